/*
 * Runs a Revit dialog that edits one or more calc point definition instances, with an accordion of
 * settings on the left and an OpenGL preview on the right. Each edit handler builds a new
 * immutable SimpleDefinition and passes it through UpdateAllDefinitions. That method writes the
 * definition to every selected instance and drops series and results when the change invalidates
 * them. It then calls UpdateForm, which regenerates missing geometry, refills the controls and
 * redraws the preview and statistics. The shared Updating flag stops handlers from reacting while
 * controls are filled in code. To pick something in the model, the form stores a SelectionMode,
 * ends its modal loop with Retry and hides; the next Load applies the values found in the public
 * Selected* properties.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.DirectContext3D;
using DevExpress.Utils;
using DevExpress.XtraBars.Navigation;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics.OpenGL;
using Valrefen.UI;
using Valrefen.UI.My;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Versioning;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Valrefen.Revit
{
    [SupportedOSPlatform("windows")]
    public partial class CalcPointsForm: ValrefenForm
    {


        #region " Overrides "

        /// <summary>
        /// Adjusts layout after the base DPI scaling. At a factor of exactly 1 nothing extra is
        /// changed.
        /// </summary>
        public override void ScaleToDpi()
        {
            base.ScaleToDpi();

            // At any scaled DPI, auto-scrolling is turned off on six of the content containers.
            // Their heights are set by ResizeAccordionContentContainer, so they do not need their
            // own scroll bars.
            if (this.DpiFactor != 1)
            {
                this.ContentGeneralGeneral.AutoScroll = false;
                this.ContentGeneralMetrics.AutoScroll = false;
                this.ContentGeneralModes.AutoScroll = false;
                this.ContentRegionGeometry.AutoScroll = false;
                this.ContentLineGeometry.AutoScroll = false;
                this.ContentStatistics.AutoScroll = false;


                // txtName sits over cbxName at the same point but is 204 px wide against 220,
                // which leaves the combo's right 16 px (its drop-down arrow) exposed. Fixing
                // txtName's height to the combo's height keeps the two aligned after scaling.
                this.txtName.AutoSize = false;
                this.txtName.Height = this.cbxName.Height;
            }
        }

        /// <summary>
        /// Localizes the base form, then the captions of every accordion element in
        /// AccordionControlElements, then the two default buttons' tooltips held in ToolTip1.
        /// </summary>
        public override void Localize()
        {
            base.Localize();

            this.AccordionControlElements.LocalizeAccordionControlElements();

            new[] { this.btnResetDefaults, this.btnSaveDefaults }.LocalizeToolTips(this.ToolTip1);
        }

        /// <summary>
        /// Updating is raised around the base load. Value-changed handlers that fire while
        /// base.LoadForm sets controls then return early and do not rewrite the definitions.
        /// </summary>
        public override void LoadForm()
        {
            this.Updating = true;
            base.LoadForm();
            this.Updating = false;
        }

        #endregion


        #region " Fields "

        public Core.Units LengthUnits { get; private set; } = Core.Units.Millimeters;

        public Core.Units IlluminanceUnits { get; private set; } = Core.Units.Lux;

        public CalcPointsStatisticsSettings StatisticsSettings { get; private set; } = new() { };

        /// <summary>
        /// 10^5 is computed as a double and rounded, giving 100000.
        /// </summary>
        public int MaximumCalcPointsToCreate { get; set; } = (int)Math.Round(Math.Pow(10, 5));

        /// <summary>
        /// Counts completed Load runs. Zero means the dialog has not finished its first showing,
        /// and DisableViewer closes the dialog in that case instead of only disabling the preview.
        /// </summary>
        private int LoadedCount = 0;

        /// <summary>
        /// Set only as the last step of the main constructor. cbxName_SelectedIndexChanged and
        /// AccordionMain_ContextButtonCustomize use it to tell construction apart from later use.
        /// </summary>
        private bool Initialized = false;
       
        /// <summary>
        /// Re-entrancy guard shared by UpdateForm, UpdateNames and most control handlers. While it
        /// is true, handlers for changes made in code return early.
        /// </summary>
        private bool Updating;

        /// <summary>
        /// While true, UpdateForm skips refilling the settings controls and only redraws. It is set
        /// during a name commit so the other controls are not rewritten.
        /// </summary>
        private bool UpdateViewerOnly;

        /// <summary>
        /// Items bound to cbxName. When there is more than one instance, entry 0 is "All (n)" and
        /// entry k is instance k-1. With a single instance, entry 0 is that instance.
        /// </summary>
        private BindingList<string> Names;

        /// <summary>
        /// Index last taken from cbxName. It is -1 until the first selection, and CalcPoints_Load
        /// restores it after rebinding the names.
        /// </summary>
        private int SelectedIndex = -1;

        private Autodesk.Revit.UI.UIDocument Doc;

        #endregion


        #region " Constructors "

        /// <summary>
        /// Builds only the controls, with no document or instances. SelectedInstances stays unset,
        /// so UpdateViewer returns before drawing.
        /// </summary>
        public CalcPointsForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Forwards to the full constructor with no help topic provider and no settings provider
        /// info.
        /// </summary>
        public CalcPointsForm(Autodesk.Revit.UI.UIDocument doc, IEnumerable<CalcPointsDefinitionInstance> instances, Core.Units LengthUnits, Core.Units illuminanceUnits, CalcPointsStatisticsSettings statisticsSettings, CalculationMode viewMode, Core.CalcPoints.Metric viewMetric, Helios.HR_DisplayComponent viewLightComponent)
        : this (doc, instances, LengthUnits, illuminanceUnits, statisticsSettings, viewMode, viewMetric, viewLightComponent, null, null) { }

        /// <summary>
        /// Everything up to Initialize runs with Updating true, so control events raised while the
        /// form is being filled do not write back to definitions. Updating is cleared before
        /// UpdateForm so that call can populate the controls. Initialized is set last.
        /// </summary>
        public CalcPointsForm(Autodesk.Revit.UI.UIDocument doc, IEnumerable<CalcPointsDefinitionInstance> instances, Core.Units lengthUnits, Core.Units illuminanceUnits, CalcPointsStatisticsSettings statisticsSettings, CalculationMode viewMode, Core.CalcPoints.Metric viewMetric, Helios.HR_DisplayComponent viewLightComponent,ValrefenHelpTopicProvider help, ValrefenSettingsProviderInfo info) : base (info, help)
        {
            this.Updating = true;
            this.InitializeComponent();

            this.Doc = doc;

            this.Instances = instances.ToList();

            this.LengthUnits = lengthUnits;
            this.IlluminanceUnits = illuminanceUnits;
            this.StatisticsSettings = statisticsSettings;

            // Zero stands for "not set" in both enums. It falls back to the Default mode and the
            // Illuminance metric.
            this.ViewMode = viewMode == 0 ? CalculationMode.Default : viewMode;
            this.ViewMetric = viewMetric == 0 ? Core.CalcPoints.Metric.Illuminance : viewMetric;

            this.ViewLightComponent = viewLightComponent;

            this.Initialize();
            this.Updating = false;

            this.UpdateForm();

            this.Initialized = true;
        }
        #endregion


        /// <summary>
        /// Prepares names, masking and accordion state from Instances. It must run after Instances,
        /// the units and the view settings are assigned, because InitializeModeMetric and
        /// InitializeLengthUnits read them.
        /// </summary>
        void Initialize()
        {
            //Update icon
            this.Icon = System.Drawing.Icon.FromHandle(Valrefen.Revit.My.Resources.Images.EditCalcPointsCommand_Large.GetHicon());

            //Display instance names
            this.Names = new BindingList<string>(this.Instances.Select(i => i.CalcPointsDefinition.Name).ToList());
            // The "All (n)" entry is added only for multiple instances. For example, three
            // instances give four items: "All (3)" followed by their three names.
            if (this.Instances.Count > 1) this.Names.Insert(0, $"All ({this.Instances.Count})");
            // Binding the list can select its first entry. cbxName_SelectedIndexChanged lets that
            // event through because Initialized is still false, which fills SelectedInstances.
            cbxName.DataSource = this.Names;

            //Determine masking
            this.MaskElements = this.Instances.SelectMany(x => x.Instance.Document.GetElements(x.CalcPointsSimpleDefinition.Options.GetMaskElementIds())).Distinct().WhereNotNullValrefen();
            // Mask category ids are parsed as long values and resolved against the active
            // document. Repeated ids across instances are not removed here.
            this.MaskCategories = this.Instances.SelectMany(x => x.CalcPointsSimpleDefinition.Options.GetMaskCategoryIds()).Select(s => new ElementId(long.Parse(s))).Select(x => Category.GetCategory(Doc.Document, x));

            this.InitializeAccordion();
            this.InitializeLengthUnits();
            this.InitializeModeMetric();

        }

        /// <summary>
        /// Sends the dialog's display length unit to the three option editors and the four numeric
        /// boxes. The boxes keep their designer ValueUnits of feet and only change how they display
        /// values.
        /// </summary>
        void InitializeLengthUnits()
        {
            this.CalcPointsRegionOptionsEditor1.LengthUnits = LengthUnits;
            this.CalcPointsLineOptionsEditor1.LengthUnits = LengthUnits;
            this.CalcPointsPointOptionsEditor1.LengthUnits = LengthUnits;

            this.txtMaskSearchDistance.DisplayUnits = LengthUnits;
            this.txtMaskOffset.DisplayUnits = LengthUnits;
            this.txtPointsSpacing.DisplayUnits = LengthUnits;
            this.txtWorkplaneOffset.DisplayUnits = LengthUnits;

        }

        /// <summary>
        /// Checks the view toggle that matches ViewMode. These toggles share GroupIndex 0 in the
        /// designer, so they behave as a single choice.
        /// </summary>
        void InitializeModeMetric()
        {
            //Update view mode
            switch (ViewMode)
            {
                case CalculationMode.Default:
                    this.chkViewDefaultMode.Checked = true;
                    break;
                case CalculationMode.Emergency:
                    this.chkViewEmergencyMode.Checked = true;
                    break;
                case CalculationMode.Daylighting:
                    this.chkViewDaylightingMode.Checked = true;
                    break;
                case CalculationMode.Horticulture:
                    this.chkViewPPFDMode.Checked = true;
                    break;
                // The combined Default|Daylighting value has no toggle, so none is checked for it.
                case CalculationMode.Default | CalculationMode.Daylighting:
                    break;
            }

            //Update view metric
            this.CalcPointsMetricEditor1.SetViewMetricCheckState(this.ViewMetric);
            this.OnViewMetricChanged();

        }

        /// <summary>
        /// Container heights are set first so that the expansion states applied next lay out at
        /// their final sizes.
        /// </summary>
        void InitializeAccordion()
        {
            this.ResizeAccordionContentContainers();
            this.SetDefaultAccordionExpandedNodes();
        }

        /// <summary>
        /// The designer sets ExpandElementMode to Single, so the else branch runs. It opens only
        /// General, its Info item and Statistics, and collapses every other section.
        /// </summary>
        void SetDefaultAccordionExpandedNodes()
        {
            this.AccordionMain.BeginUpdate();

            if (this.AccordionMain.ExpandElementMode == ExpandElementMode.Multiple)
            {
                this.AccordionGeneral.Expanded = true;
            }
            else
            {
                this.AccordionGeneral.Expanded = true;
                this.AccordionGeneralGeneral.Expanded = true;
                this.AccordionGeneralMetrics.Expanded = false;
                this.AccordionGeneralModes.Expanded = false;
                this.AccordionRegion.Expanded = false;
                this.AccordionLine.Expanded = false;
                this.AccordionPoints.Expanded = false;
                this.AccordionRegionOptions.Expanded = false;
                this.AccordionLineOptions.Expanded = false;
                this.AccordionPointsOptions.Expanded = false;
                this.AccordionRegionGeometry.Expanded = false;
                this.AccordionLineGeometry.Expanded = false;
                this.AccordionPointsGeometry.Expanded = false;
                this.AccordionStatistics.Expanded = true;
            }

            this.AccordionMain.EndUpdate();
        }

        /// <summary>
        /// Fits each listed container to its content, then repaints the accordion once at the end.
        /// </summary>
        void ResizeAccordionContentContainers()
        {
            this.ResizeAccordionContentContainer(this.ContentGeneralGeneral);
            this.ResizeAccordionContentContainer(this.ContentGeneralMetrics);
            this.ResizeAccordionContentContainer(this.ContentGeneralModes);
            this.ResizeAccordionContentContainer(this.ContentRegionOptions);
            this.ResizeAccordionContentContainer(this.ContentLineOptions);
            this.ResizeAccordionContentContainer(this.ContentPointOptions);
            this.ResizeAccordionContentContainer(this.ContentRegionGeometry);
            this.ResizeAccordionContentContainer(this.ContentLineGeometry);
            this.ResizeAccordionContentContainer(this.ContentPointsGeometry);
            this.ResizeAccordionContentContainer(this.ContentStatistics);

            this.AccordionMain.Refresh();
        }

        /// <summary>
        /// Sets the height to the lowest child bottom plus bottom padding. For
        /// ContentGeneralGeneral the lowest child is txtWorkplaneOffset at Y 89 with height 21,
        /// which gives 110 + 3 = 113. The container must hold at least one control, or Max has no
        /// elements.
        /// </summary>
        void ResizeAccordionContentContainer(AccordionContentContainer contentContainer)
        {
            int max = contentContainer.Controls.Cast<Control>().Max(c => c.Location.Y + c.Size.Height) + contentContainer.Padding.Bottom;
            contentContainer.Height = max;
        }

        /// <summary>
        /// Runs each time the form loads. It rebuilds the viewer and name list, and from the second
        /// run onward applies the result of the pending model pick named by SelectMode.
        /// </summary>
        void CalcPoints_Load(object sender, EventArgs e)
        {
            // The viewer is recreated on every load. UpdateViewer can draw only after
            // ViewerInitialized becomes true.
            InitializeViewer();

            UpdateViewer();

            // The name list is rebound under Updating, then the earlier selection is restored.
            // This keeps the rebind from replacing SelectedInstances with the first entry.
            var selectedIndex = this.SelectedIndex;
            var updating = this.Updating;
            this.Updating = true;
            Names = new BindingList<string>(Instances.Select(i => i.CalcPointsDefinition.Name).ToList());
            if (Instances.Count > 1) Names.Insert(0, $"All ({Instances.Count})");
            cbxName.DataSource = Names;
            this.Updating = updating;
            if (selectedIndex >= 0) cbxName.SelectedIndex = selectedIndex;
            
            
            // On the first load nothing has been picked yet, so only later loads apply Selected*
            // values.
            if (LoadedCount > 0)
            {
                var selectionMode = this.SelectMode;
                switch (selectionMode)
                {
                    case SelectionMode.Boundary:
                        if (this.SelectedBoundaryElements == null) break;
                        // The picked boundaries replace all regions of each selected definition.
                        // The update is forced so it is applied even when the result is
                        // equivalent.
                        var regions = this.SelectedBoundaryElements.Select(b => b.Boundary).ToImmutableArray();
                        UpdateAllDefinitions(d => d.WithGeometry(d.Geometry.WithRegions(regions)), forceUpdate: true);
                        // Instances that keep their name in sync with the model are renamed from
                        // the new geometry. The name list and text box are then refreshed.
                        foreach (var i in this.SelectedInstances)
                        {
                            if (i.CalcPointsSimpleDefinition.Options.SyncName == true)
                            {
                                i.SyncName();
                            }
                        }
                        this.UpdateNames(true);
                        this.txtName.Text = this.Names[this.SelectedIndex];
                        break;
                    case SelectionMode.Line:
                        if (this.SelectedLineElements == null) break;
                        // Every line of every picked line element is flattened into one list,
                        // which replaces the definition's lines.
                        var lines = this.SelectedLineElements.SelectMany(b => b.Lines).ToList().ToImmutableArray();
                        UpdateAllDefinitions(d => d.WithGeometry(d.Geometry.WithLines(lines)), forceUpdate: true);
                        foreach (var i in this.SelectedInstances)
                        {
                            if (i.CalcPointsSimpleDefinition.Options.SyncName == true)
                            {
                                i.SyncName();
                            }
                        }
                        this.UpdateNames(true);
                        this.txtName.Text = this.Names[this.SelectedIndex];
                        break;
                    // Direction and point picks for region aiming both store the same Vector3 as
                    // the meter aiming parameter. The two line and two point cases that follow do
                    // the same for their own options.
                    case SelectionMode.BoundaryMeterAimingDirection:
                    case SelectionMode.BoundaryMeterAimingPoint:
                        if (this.SelectedMeterAimingParameter == null) break;
                        UpdateAllDefinitions(
                            d =>
                                d.WithOptions(
                                    d.Options.WithRegionOptions(
                                        d.Options.RegionOptions.WithMeterAiming(
                                            d.Options.RegionOptions.MeterAiming.WithParameter(this.SelectedMeterAimingParameter)))));
                        break;
                    case SelectionMode.LineMeterAimingDirection:
                    case SelectionMode.LineMeterAimingPoint:
                        if (this.SelectedMeterAimingParameter == null) break;
                        UpdateAllDefinitions(
                            d =>
                                d.WithOptions(
                                    d.Options.WithLineOptions(
                                        d.Options.LineOptions.WithMeterAiming(
                                            d.Options.LineOptions.MeterAiming.WithParameter(this.SelectedMeterAimingParameter)))));
                        break;
                    case SelectionMode.PointMeterAimingDirection:
                    case SelectionMode.PointMeterAimingPoint:
                        if (this.SelectedMeterAimingParameter == null) break;
                        UpdateAllDefinitions(
                            d =>
                                d.WithOptions(
                                    d.Options.WithPointOptions(
                                        d.Options.PointOptions.WithMeterAiming(
                                            d.Options.PointOptions.MeterAiming.WithParameter(this.SelectedMeterAimingParameter)))));
                        break;
                    case SelectionMode.BoundaryOrigin:
                        if (this.SelectedBoundaryOrigin == null) break;
                        UpdateAllDefinitions(d => d.WithOptions(d.Options.WithRegionOptions(d.Options.RegionOptions.WithOrigin(this.SelectedBoundaryOrigin))));
                        break;
                    // Rebuilds mask ids from the current MaskElements, as UniqueIds, and
                    // MaskCategories, as "Category_<id>". It sets the mask region to null so the
                    // old cached region is dropped.
                    case SelectionMode.MaskElements:
                        UpdateAllDefinitions(d =>
                        {
                            var allElements = this.MaskElements?.Select(x => x.UniqueId);
                            var allCategories = this.MaskCategories?.Select(x => x.Id.Value).Select(x => $"Category_{x}");
                            d = d.WithGeometry(d.Geometry.WithMaskRegion(null));
                            var options = d.Options.WithMaskIds(allElements.Concat(allCategories).ToHashSet());
                            d = d.WithOptions(options);

                            return d;
                        });
                        break;
                    // Reached after OK passed spacing validation; a plain UpdateForm refreshes
                    // from the new spacing.
                    case SelectionMode.UpdateSpacing:
                        this.UpdateForm();
                        break;
                    case SelectionMode.None:
                    default:
                        break;
                }
            }

            // Pending pick state is cleared so a later load does not apply it twice.
            // SelectedBoundaryOrigin is not reset here.
            this.SelectedBoundaryElements = null;
            this.SelectedLineElements = null;
            this.SelectedMeterAimingParameter = null;
            this.SelectMode = SelectionMode.None;

            // Refreshes the geometry lists and counts after any pick. LoadedCount rises last, so
            // the first load still counts as zero while it runs.
            this.HandleAccordionGeometryChanges();

            this.LoadedCount += 1;
        }

        /// <summary>
        /// Fills the region, line and mask lists from the selection and shows their counts in the
        /// section titles. Empty sections are left open for input, and sections that have content
        /// open their options.
        /// </summary>
        void HandleAccordionGeometryChanges()
        {
            this.AccordionMain.BeginUpdate();

            // Face-hosted instances with a host element list that host as a region, marked with a
            // localized "Face" suffix.
            var selectedHostedNames = this.SelectedInstances
                .Where(i => i.IsFaceHosted && i.HostInfo?.HostElement != null)
                .Select(i => i.HostInfo?.HostElement?.FullName() + " (" + ControlExtensions.Localize("Face") + ")");

            var regions = this.SelectedInstances.SelectMany(i => i.AssociatedBoundaryElements).Select(e => e.Name).Concat(selectedHostedNames);
            var lines = this.SelectedInstances.SelectMany(i => i.AssociatedLineElements).Select(e => e.Name);
            var maskElements = this.MaskElements.EmptyIfNullValrefen().Select(x => x.FullName());
            var maskCategories = this.MaskCategories.EmptyIfNullValrefen().Select(x => x.FullName());

            // Removes a trailing " (n)" before adding the new count, so repeated calls do not pile
            // counts up. For example, "Areas (3)" becomes "Areas", and then "Areas (5)".
            var regionTitle = Regex.Replace(this.AccordionRegionGeometry.Text ?? "", @" \(\d+\)$", "");
            var lineTitle = Regex.Replace(this.AccordionLineGeometry.Text ?? "", @" \(\d+\)$", "");
            this.AccordionRegionGeometry.Text = $"{regionTitle} ({regions.Count()})";
            this.AccordionLineGeometry.Text = $"{lineTitle} ({lines.Count()})";
            this.txtRegions.Text = string.Join(Environment.NewLine, regions);
            this.txtLines.Text = string.Join(Environment.NewLine, lines);
            this.txtMasking.Text = string.Join(Environment.NewLine, maskElements.Concat(maskCategories));
            // Region and line picking is enabled only when exactly one level-hosted instance is
            // selected.
            this.btnSelectRegions.Enabled = this.SelectionIsSingleLevelHostedInstance;
            this.btnSelectLines.Enabled = this.SelectionIsSingleLevelHostedInstance;

            // With no regions the geometry item opens so the user can pick; with regions the
            // options item opens instead. The line items follow the same rule.
            this.AccordionRegionGeometry.Expanded = regions.Count() == 0;
            this.AccordionRegionOptions.Expanded = regions.Count() != 0;
            this.AccordionLineGeometry.Expanded = lines.Count() == 0;
            this.AccordionLineOptions.Expanded = lines.Count() != 0;
            // The mask section opens when at least one mask element or category exists.
            this.AccordionMask.Expanded = maskElements.Count() + maskCategories.Count() != 0;

            this.AccordionMain.EndUpdate();
            this.AccordionMain.Refresh();
            return;

        }

        #region " Fields "

        /// <summary>
        /// Every instance given to the dialog. SelectedInstances is either this whole list or one
        /// of its items.
        /// </summary>
        public IReadOnlyList<CalcPointsDefinitionInstance> Instances { get; private set; }

        private IEnumerable<AccordionControlElement> _AccordionControlElements = null;

        /// <summary>
        /// Built once on first use. Localize passes this list to the localization extension.
        /// </summary>
        private IEnumerable<AccordionControlElement> AccordionControlElements => _AccordionControlElements ??= new[] { this.AccordionGeneral, this.AccordionGeneralGeneral, this.AccordionGeneralMetrics, this.AccordionGeneralModes, 
            this.AccordionRegion, this.AccordionLine, this.AccordionMask, this.AccordionPoints, this.AccordionRegionOptions, this.AccordionLineOptions, this.AccordionPointsOptions,
            this.AccordionRegionGeometry, this.AccordionLineGeometry, this.AccordionPointsGeometry, this.AccordionStatistics};
        #endregion

        #region " Instances "

        /// <summary>
        /// Applies the updater to each selected instance's definition, then refreshes the whole
        /// form once. Nothing is written for instances outside the current selection.
        /// </summary>
        void UpdateAllDefinitions(Func<SimpleDefinition, SimpleDefinition> updater, bool forceUpdate = false, bool forceInvalidate = false)
        {
            foreach (var instance in this.SelectedInstances)
            {
                var def = updater(instance.CalcPointsSimpleDefinition);
                UpdateDefinition(def, instance, forceUpdate, forceInvalidate);
            }
            UpdateForm();
        }
        /// <summary>
        /// The index overload passes each instance's position in SelectedInstances. The option
        /// editors return lists filled in that same order by UpdateForm, so list[i] belongs to
        /// instance i.
        /// </summary>
        void UpdateAllDefinitions(Func<SimpleDefinition, int, SimpleDefinition> updater, bool forceUpdate = false, bool forceInvalidate = false)
        {
            for (int i = 0; i < this.SelectedInstances.Count; i++)
            {
                var instance = this.SelectedInstances[i];
                var def = updater(instance.CalcPointsSimpleDefinition, i);
                UpdateDefinition(def, instance, forceUpdate, forceInvalidate);
            }
            UpdateForm();
        }
        /// <summary>
        /// Compares old and new before anything is replaced, because invalidation depends on the
        /// old definition. Writes happen only when forced or when something differs. Series,
        /// results and the Revit result parameters are cleared only when the change invalidates
        /// them or when forceInvalidate is set.
        /// </summary>
        void UpdateDefinition(SimpleDefinition definition, CalcPointsDefinitionInstance instance, bool forceUpdate, bool forceInvalidate)
        {

            // Only update if the definition needs to change.
            bool invalidate = this.SeriesInvalidate(instance.CalcPointsSimpleDefinition, definition);

            // forceUpdate writes the definition even if it is equivalent. Force alone does not
            // clear results.
            if (forceUpdate || !DefinitionsAreEquivalent(instance.CalcPointsSimpleDefinition, definition))
            {
                instance.CalcPointsDefinition = definition;
                if (invalidate || forceInvalidate)
                {
                    instance.CalcPointsSeries = null;
                    instance.CalcPointsResults = null;

                    // Parameter reset runs in its own Revit transaction. Clearing the series here
                    // makes the next UpdateForm regenerate geometry for this instance.
                    RevitTransactionWrapper.InvokeTransaction(instance.Instance.Document, () =>
                    {
                        instance.UpdateResultsParameters(reset: true);
                    }, "Reset Results Parameters", "Could not reset results parameters.");
                }
            }
        }

        /// <summary>
        /// Equal when names match (null counts as empty), metric flags match, layer sets hold the
        /// same members in any order, and the options are equivalent.
        /// </summary>
        bool DefinitionsAreEquivalent(SimpleDefinition a, SimpleDefinition b)
        {
            if ((a.Name ?? "") != (b.Name ?? "")) return false;
            if (a.Metrics != b.Metrics) return false;
            if (!(a.Layers.SetEquals(b.Layers))) return false;

            if (!Core.CalcPoints.SimpleOptions.OptionsAreEquivalent(a?.Options, b?.Options)) return false;

            return true;
        }

        /// <summary>
        /// Returns true when a metric or layer is removed, or when the options differ. Additions
        /// alone do not invalidate. For example, layers {Default, Emergency} to {Default} returns
        /// true, while a change to {Default, Emergency, Daylighting} passes the layer check. A
        /// rename never invalidates.
        /// </summary>
        bool SeriesInvalidate(SimpleDefinition existing, SimpleDefinition updated)
        {

            var existingMetrics = existing.Metrics.GetEnumFlags();
            var updatedMetrics = updated.Metrics.GetEnumFlags();
            // Each metric flag held before must still be set in the updated definition.
            foreach (var metric in existingMetrics)
            {
                if (!updatedMetrics.Contains(metric)) return true;
            }

            // Each layer held before must still be present afterwards.
            foreach (var layer in existing.Layers)
            {
                if (!updated.Layers.Contains(layer)) return true;
            }

            // Any option difference invalidates, whether or not the spacing changed.
            if (!Core.CalcPoints.SimpleOptions.OptionsAreEquivalent(existing?.Options, updated?.Options)) return true;

            return false;
        }

        #endregion

        #region " UI "

        /// <summary>
        /// Regenerates missing series, pushes the selected definitions into the controls, and
        /// redraws. Regeneration runs before the Updating check, so nested calls still rebuild
        /// geometry. Exceptions are logged and not rethrown.
        /// </summary>
        void UpdateForm()
        {
            try
            {
                var instances = this.SelectedInstances;

                // Validate and clean up regenerated calc series
                var seriesNeedRegeneration = instances.Where(i => i.CalcPointsSeries is null || i.CalcPointsSeries.Series.IsNullOrEmptyValrefen());
                // The count check covers all selected definitions at the dialog's length unit. If
                // it fails, the preview is turned off instead of generating too many points.
                if (!CalcPointsSpacingValidator.ValidateCalcPointsCount(SelectedInstances.Select(x => x.CalcPointsSimpleDefinition), this.LengthUnits, true))
                {
                    // Raising LoadedCount first makes DisableViewer take its disable branch rather
                    // than closing the dialog, even during construction.
                    this.LoadedCount += 1;
                    this.DisableViewer();
                }
                // While the preview is off, no geometry is regenerated. Generation failures during
                // the first load close the dialog through DisableViewer.
                if (!this.ViewerDisabled)
                {
                    foreach (var instance in seriesNeedRegeneration)
                    {
                        if (instance.IsLevelHosted && !instance.UpdateCalcPointsLevelHostedGeometry(updateSeriesAndResults: true, showProgress: true, maskingSolids: null)) this.DisableViewer();
                        if (instance.IsFaceHosted && !instance.UpdateCalcPointsFaceHostedGeometry(updateSeriesAndResults: true, showProgress: true)) this.DisableViewer();
                    }
                }


                // Guards the control refill, which would otherwise set off handlers that call back
                // into this method.
                if (this.Updating) return;
                this.Updating = true;

                
                // When UpdateViewerOnly is set, as during a name commit, only the preview and
                // statistics are refreshed.
                if (!this.UpdateViewerOnly)
                {
                    // The sync button is hidden only when every selected instance already syncs
                    // its name.
                    if (instances.All(x => x.CalcPointsSimpleDefinition.Options.SyncName == true))
                    {
                        this.btnSyncName.Visible = false;
                    }
                    else
                    {
                        this.btnSyncName.Visible = true;
                    }

                    // General
                    CalcPointsMetricEditor1.UpdateControl(instances.Select(i => i.CalcPointsSimpleDefinition));

                    // Each mode checkbox becomes checked, unchecked or indeterminate depending on
                    // whether the selected definitions agree on that layer.
                    UpdateCheckbox(chkDefaultMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Default.ToString())));
                    UpdateCheckbox(chkEmergencyMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Emergency.ToString())));
                    UpdateCheckbox(chkDaylightingMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Daylighting.ToString())));
                    UpdateCheckbox(chkHorticultureMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Horticulture.ToString())));

                    var pointSpacingXYDistinct = instances.Select(i => i.CalcPointsSimpleDefinition.Options.RegionOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();
                    var pointSpacingLineDistinct = instances.Select(i => i.CalcPointsSimpleDefinition.Options.LineOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();
                    if (pointSpacingXYDistinct is not null && pointSpacingLineDistinct != 0 && pointSpacingXYDistinct.X == pointSpacingLineDistinct && pointSpacingXYDistinct.Y == pointSpacingLineDistinct)
                    {
                        this.txtPointsSpacing.Value = pointSpacingLineDistinct;
                        this.txtPointsSpacing.ShowText = true;
                    }
                    else
                    {
                        this.txtPointsSpacing.Value = 0;
                        this.txtPointsSpacing.ShowText = false;
                    }
                    // Workplane height is the Z of the region points offset.
                    UpdateTextbox(this.txtWorkplaneOffset, instances.Select(i => i.CalcPointsSimpleDefinition.Options.RegionOptions.PointsOffset.Z));


                    // Region/Line Options
                    CalcPointsRegionOptionsEditor1.Options = instances.Select(i => i.CalcPointsSimpleDefinition.Options.RegionOptions).ToList();
                    // Each editor receives one options entry per selected instance, in selection
                    // order.
                    CalcPointsLineOptionsEditor1.Options = instances.Select(i => i.CalcPointsSimpleDefinition.Options.LineOptions).ToList();
                    CalcPointsPointOptionsEditor1.Options = instances.Select(i => i.CalcPointsSimpleDefinition.Options.PointOptions).ToList();

                    //Masking
                    UpdateTextbox(this.txtMaskSearchDistance, instances.Select(i => i.CalcPointsSimpleDefinition.Options.MaskSearchDistance));
                    // Mask offset is read from the region options, while search distance comes
                    // from the top-level options.
                    UpdateTextbox(this.txtMaskOffset, instances.Select(i => i.CalcPointsSimpleDefinition.Options.RegionOptions.MaskOffset));

                    // Prevent visibility glitch
                    this.AccordionMain.Refresh();

                }

                // The preview is redrawn even when the settings refill is skipped.
                UpdateViewer();

                this.Updating = false;
            }
            catch (Exception ex)
            {
                // Errors are logged with no message to the user. Updating can stay true if the
                // failure happens after it was set.
                ex.Log("OnDefinitionChanged");
            }
        }

        /// <summary>
        /// With one distinct value, that value is shown. With mixed values, the text is hidden but
        /// Value still takes the first value. values must not be empty, since First is called
        /// whenever the distinct count is not 1.
        /// </summary>
        void UpdateTextbox(ValrefenNumericTextbox textbox, IEnumerable<double> values)
        {
            var distinct = values.Distinct();
            if (distinct.Count() == 1)
            {
                textbox.Value = distinct.First();
                textbox.HideText = false;
            }
            else
            {
                textbox.HideText = true;
                textbox.Value = values.First();
            }
        }

        /// <summary>
        /// Mixed values, or none, set the box to Indeterminate. Otherwise it takes the shared
        /// value.
        /// </summary>
        void UpdateCheckbox(CheckBox checkbox, IEnumerable<bool> values)
        {
            var distinct = values.Distinct();
            if (distinct.Count() == 1)
            {
                checkbox.Checked = distinct.First();
            }
            else
            {
                checkbox.CheckState = CheckState.Indeterminate;
            }
        }
        #endregion

        #region " Viewer "

        /// <summary>
        /// Setting ViewMode, ViewMetric or ViewLightComponent redraws the preview at once;
        /// UpdateViewer returns early before the viewer exists.
        /// </summary>
        public CalculationMode ViewMode { get => _ViewMode; set { this._ViewMode = value; this.UpdateViewer(); } }
        private CalculationMode _ViewMode;

        /// <summary>
        /// Labels the preview with the metric that its calc points show.
        /// </summary>
        private void ShowMetricLabel()
        {
            var label = this.ViewMetric.ToResourceString();
            var overlay = new Overlay(new Renderer("Metric Label Overlay"));
            overlay.Renderer.AddText(new TextCell(label, Transform3.Identity, AlignVertical.Bottom, AlignHorizontal.Left), label, new TextStyle(new FontSettings("Arial", 1), Core.Color4.SilverLight));
            overlay.ScaleFactor = 0.5;
            this.Viewer1.ViewRenderer.AddOverlay(overlay);
        }

        public Core.CalcPoints.Metric ViewMetric { get => _ViewMetric; set { this._ViewMetric = value; this.UpdateViewer(); } }
        private Core.CalcPoints.Metric _ViewMetric;

        public Helios.HR_DisplayComponent ViewLightComponent { get => _ViewLightComponent; set { this._ViewLightComponent = value; this.UpdateViewer(); } }
        private Helios.HR_DisplayComponent _ViewLightComponent;

        UI.OpenGL.Viewer Viewer1;
        bool ViewerInitialized = false;
        bool ViewerDisabled = false;
        /// <summary>
        /// Either Instances or a one-item list taken from it, set by cbxName. UpdateViewer returns
        /// early while it is null or empty.
        /// </summary>
        IReadOnlyList<CalcPointsDefinitionInstance> SelectedInstances;

        /// <summary>
        /// Replaces any previous viewer. The refresh button is added back because clearing the
        /// panel removes it too.
        /// </summary>
        void InitializeViewer()
        {
            this.ViewerInitialized = false;

            this.pnlViewer.Controls.Clear();

            this.Viewer1 = new UI.OpenGL.Viewer();

            this.pnlViewer.Controls.Add(this.Viewer1);
            this.pnlViewer.Controls.Add(this.btnRefreshViewer);
            this.Viewer1.Dock = DockStyle.Fill;
            this.Viewer1.ViewRenderer.DisplaySettings.LengthUnits = this.LengthUnits;
            this.Viewer1.ViewToolbarVisible = true;
            this.Viewer1.StatusToolbarVisible = true;
            this.Viewer1.Projection = ViewProjection.Orthographic;
            this.Viewer1.SetDefaultView(DefaultView.Above, resetAll: true);
            this.Viewer1.HomeCameraCommandVisible = false;
            this.Viewer1.ViewCubeCommandVisible = false;
            this.Viewer1.ViewOrientationCommandVisible = false;
            this.Viewer1.WallSectionCommandVisible = false;
            this.Viewer1.UsingFloorPlaneCommandVisible = false;
            this.Viewer1.ViewCategoriesCommandVisible = false;
            this.Viewer1.MaterialTransparencyCommandVisible = false;

            // The viewer is scaled to the form's DPI before drawing is enabled.
            this.Viewer1.ScaleToDpi(this.DpiFactor);
            this.ViewerInitialized = true;

        }

        /// <summary>
        /// Draws every selected, non-orphaned instance into one shared renderer, filtered to
        /// ViewMode as the layer and ViewMetric as the metric. It then adds either the metric label
        /// or a "Preview Unavailable" overlay, and refreshes the statistics. The cursor is reset in
        /// finally, even if an error is logged.
        /// </summary>
        void UpdateViewer()
        {
            try
            {
                if (!this.ViewerInitialized) return;

                if (this.SelectedInstances.IsNullOrEmptyValrefen()) return;

                this.Cursor = Cursors.WaitCursor;

                // One renderer collects geometry from all selected instances. It is assigned to
                // the viewer again after each instance, so the view always holds everything drawn
                // up to that point.
                var rendererData = new Renderer(this.Name);
                this.Viewer1.ViewRenderer.ClearOverlays();

                // A disabled preview shows an empty renderer and the refresh button in place of
                // the viewer.
                if (this.ViewerDisabled)
                {
                    this.btnRefreshViewer.Visible = true;
                    this.Viewer1.ViewRenderer.Renderer = rendererData;
                    this.Viewer1.Visible = false;
                }
                else
                {
                    this.Viewer1.Visible = true;
                    this.btnRefreshViewer.Visible = false;

                    foreach (var instance in this.SelectedInstances.Where(x => !x.IsOrphaned))
                    {
                        if (instance.CalcPointsDefinition is not null)
                        {
                            var displayStyle = new CalcPointsDisplayStyle(null, null, null, null, null, null, null, null);
                            var renderer = new CalcPointsAndContoursRenderer(rendererData, displayStyle);
                            renderer.MaximumCalcPointsToDisplayPerSeries = this.MaximumCalcPointsToDraw;
                            renderer.Metrics = this.ViewMetric;
                            // Only the layer named by ViewMode is drawn, for example "Emergency".
                            renderer.Layers = new HashSet<string>(new[] { ViewMode.ToString() });

                            // Calc results
                            var results = instance.CalcPointsResults?.Results.Where(x => x.Metric == this.ViewMetric).Select(r => r.ConvertToDisplayUnits(this.IlluminanceUnits)).EmptyIfNullValrefen();
                            // Results are cut down to the viewed metric and converted to the
                            // dialog's illuminance unit. A missing result set becomes an empty
                            // group.
                            var resultGroup = new ResultGroup(results);

                            //Draw the calc points
                            renderer.Draw(instance.CalcPointsDefinition, instance.CalcPointsSeries, resultGroup, true);

                            // Handled the hosted objects (such as topography, boundaries).
                            var hostedGeometry = instance.AssociatedBoundaryElements.Select(e => e.SolidGeometry);
                            // The host element's surfaces are drawn in the host link's transform
                            // when the host sits in a linked model.
                            var hostElement = instance.HostInfo?.HostElement;
                            if (hostElement is not null)
                            {
                                var hostedSurfaces = GeometryParser.CreateSurfacesFromElement(hostElement, instance.HostInfo.HostLinkInstance?.GetTransform());
                                hostedGeometry = hostedGeometry.Concat(new[] { hostedSurfaces });
                            }

                            // Mask elements are resolved from their ids once per instance and kept
                            // in ViewerElementCache. Later redraws reuse the cache instead of
                            // searching the document again.
                            if (!instance.CalcPointsSimpleDefinition.MaskElementIdCache.IsNullOrEmptyValrefen())
                            {
                                if (instance.ViewerElementCache.IsNullOrEmptyValrefen())
                                {
                                    instance.ViewerElementCache = instance.CalcPointsSimpleDefinition
                                        .MaskElementIdCache
                                        .Select(x => x.GetElementFromId(instance.Instance.Document))
                                        .Where(e => e?.Item1 is not null)
                                        .Select(x => new ElementInfo(x.Item1, x.Item2, x.Item2?.LinkInstances.FirstOrDefault()))
                                        .ToArray();
                                }

                                // Low-resolution surfaces of the masking elements are added as
                                // outline geometry.
                                hostedGeometry = hostedGeometry.Append(new SurfaceGeometry3(instance.ViewerElementCache.SelectMany(x =>x.LowResolutionSurfaces.Surfaces)));
                            }

                            // All additional geometry is drawn as mid-grey lines, colour (0.5,
                            // 0.5, 0.5) with full alpha.
                            rendererData.AddLines(hostedGeometry, RendererLayers.AdditionalViewGeometry, new LineStyle(new Core.Color4(0.5, 0.5, 0.5, 1)));
                            this.Viewer1.ViewRenderer.Renderer = rendererData;

                            // The "unavailable" text shows only when there are no calc points, no
                            // hosted geometry and no host element.
                            if (instance.CalcPointsSeries.CalcPointsCount <= 0 && hostedGeometry.ToList().IsNullOrEmptyValrefen() && hostElement is null)
                            {
                                var textCell = new TextCell("Preview Unavailable", Transform3.Identity, AlignVertical.Middle, AlignHorizontal.Center);
                                var overlay = new Overlay(new Renderer("Preview Unavailable Overlay"));
                                overlay.Renderer.AddText(textCell, "Preview Unavailable", new TextStyle(new FontSettings("Arial", 1), Core.Color4.SilverLight));
                                overlay.ScaleFactor = 0.5;
                                this.Viewer1.ViewRenderer.AddOverlay(overlay);
                            }
                            else
                            {
                                ShowMetricLabel();
                            }
                            this.Viewer1.RepaintCanvas();
                        }
                    }
                }

                // Statistics are refreshed after drawing, including when the preview is disabled.
                this.UpdateStatistics();

                return;
            }
            catch (Exception bme)
            {
                bme.Log("Could not draw calc points.");
                return;
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Before the first load completes (LoadedCount 0), a failure cancels and closes the
        /// dialog. After that it only marks the preview disabled until the refresh button or OK
        /// clears the flag.
        /// </summary>
        void DisableViewer()
        {
            if (this.LoadedCount == 0)
            {
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
            else
            {
                this.ViewerDisabled = true;
            }
        }

        public int MaximumCalcPointsToDraw { get; set; }

        #endregion

        #region " Statistics "

        /// <summary>
        /// Shows status, daylighting site, daylighting condition and the statistics grid for a
        /// single selected instance, and clears them when several are selected. Grid rows are shown
        /// or hidden by StatisticsSettings.
        /// </summary>
        void UpdateStatistics()
        {

            var distinctInstance = this.SelectedInstances.SingleOrDefaultIfMultiple();
            if (distinctInstance is null)
            {
                this.txtStatus.Text = null;
                this.txtDaylightingSite.Text = null;
                this.txtDaylightingCondition.Text = null;
                this.prpStatistics.SelectedObject = null;
            }
            else
            {
                // Shows the localized "Calculated" or "Not Calculated" followed by the updated
                // value, both for the current mode and metric.
                this.txtStatus.Text = $"{(distinctInstance.get_Calculated(this.ViewMode,this.ViewMetric)? ControlExtensions.Localize("Calculated") : ControlExtensions.Localize("Not Calculated"))} {distinctInstance.get_Updated(this.ViewMode, this.ViewMetric)}";
                this.txtDaylightingSite.Text = distinctInstance.DaylightingSite;
                this.txtDaylightingCondition.Text = distinctInstance.DaylightingCondition;
                // Statistics are requested in the metric's value units and the display unit chosen
                // for the dialog's illuminance unit.
                var stats = distinctInstance.Statistics(this.ViewMode, this.ViewMetric, this.ViewMetric.ValueUnits(), this.ViewMetric.DisplayUnits(this.IlluminanceUnits));
                if (stats != null)
                {
                    var statsView = new StatisticsWrapper(stats);
                    
                    // The range limits are converted from Revit database units to display units
                    // for editing. prpStatistics_CellValueChanged converts them back.
                    statsView.RangeMaximum = statsView.RangeMaximum.ConvertUnits(this.ViewMetric.RevitDatabaseUnits(), this.ViewMetric.DisplayUnits(this.IlluminanceUnits));
                    statsView.RangeMinimum = statsView.RangeMinimum.ConvertUnits(this.ViewMetric.RevitDatabaseUnits(), this.ViewMetric.DisplayUnits(this.IlluminanceUnits));

                    this.prpStatistics.SelectedObject = statsView;
                }
                else
                {
                    this.prpStatistics.SelectedObject = null;
                }
                // A row stays visible when StatisticsSettings has a public bool property matching
                // the row's field name, ignoring case, and that property is true. Rows with no
                // matching property keep their current visibility.
                foreach (DevExpress.XtraVerticalGrid.Rows.BaseRow row in this.prpStatistics.Rows)
                {
                    var prop = this.StatisticsSettings.GetType().GetProperty(row.Properties.FieldName, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase);
                    if (prop is not null)
                    {
                        row.Visible = (bool)prop.GetValue(this.StatisticsSettings);
                    }
                }
            }
            // At scaled DPI, column widths are recomputed to fit.
            if (this.DpiFactor != 1)
            {
                this.prpStatistics.BestFit();
            }
        }

        #endregion


        #region " Selection Mode "

        /// <summary>
        /// Region and line picking apply only when exactly one instance is selected and it is
        /// level-hosted.
        /// </summary>
        bool SelectionIsSingleLevelHostedInstance { get => this.SelectedInstances.Count == 1 && this.SelectedInstances.First().IsLevelHosted; }

        /// <summary>
        /// Set before hiding for a pick, and read and cleared by CalcPoints_Load on the next load.
        /// </summary>
        public IEnumerable<BoundaryElement> SelectedBoundaryElements { get; set; }
        public IEnumerable<LineElement> SelectedLineElements { get; set; }
        public Vector3 SelectedMeterAimingParameter { get; set; }
        public Vector3 SelectedBoundaryOrigin { get; set; }
        /// <summary>
        /// Tells CalcPoints_Load which picked value to apply. None means no pick is pending.
        /// </summary>
        public SelectionMode SelectMode { get; set; }

        #endregion


        #region " Form Events "

        /// <summary>
        /// Switches which instances later edits affect, then refreshes the form.
        /// </summary>
        void cbxName_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignored only while Updating is raised after construction. Before Initialized is set,
            // the selection made while the names are bound still goes through.
            if (this.Initialized && this.Updating) return;

            this.SelectedIndex = this.cbxName.SelectedIndex;
            // Index 0 selects all instances; any other index k selects instance k-1. With a single
            // instance, index 0 selects that one.
            if (this.SelectedIndex == 0)
            {
                this.SelectedInstances = this.Instances;
            }
            else
            {
                this.SelectedInstances = [this.Instances[this.SelectedIndex - 1]];
            }

            // The name box is filled under Updating so that the fill is not taken as a user
            // rename.
            this.Updating = true;
            this.txtName.Text = this.Names[this.SelectedIndex];
            this.txtName.Focus();
            this.Updating = false;

            this.UpdateForm();
        }

        /// <summary>
        /// Commits a typed name on leaving the box. A user-edited name also turns off name syncing
        /// for the selected definitions.
        /// </summary>
        void txtName_Leave(object sender, EventArgs e)
        {
            UpdateNamesAndDefinitions();
            if (this.txtName.Modified)
            {
                UpdateAllDefinitions(d => d.WithOptions(d.Options.WithSyncName(false)), forceUpdate: true);
            }
        }

        /// <summary>
        /// Up and Down commit the current name and then step through cbxName, clamped to the first
        /// and last item.
        /// </summary>
        void txtName_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Up:
                    {
                        this.UpdateNamesAndDefinitions();
                        // Math.Max keeps the index at 0 or higher.
                        this.cbxName.SelectedIndex = Math.Max(this.SelectedIndex - 1, 0);
                        e.Handled = true;
                        break;
                    }
                case Keys.Down:
                    {
                        this.UpdateNamesAndDefinitions();
                        this.cbxName.SelectedIndex = Math.Min(this.SelectedIndex + 1, this.cbxName.Items.Count - 1);
                        e.Handled = true;
                        break;
                    }
            }
        }

        /// <summary>
        /// When the user changed the text, it is written as the name of every selected definition.
        /// Otherwise only the list labels are refreshed. Returns at once while Updating is set.
        /// </summary>
        void UpdateNamesAndDefinitions()
        {
            if (this.Updating) return;
            if (this.txtName.Modified)
            {
                // Only the preview is redrawn during the rename, so the rest of the controls,
                // including txtName, are not reloaded.
                this.UpdateViewerOnly = true;
                var name = this.txtName.Text;
                UpdateAllDefinitions(d => d.WithName(name));
                // false keeps the "All" entry's text. With "All" selected and a typed name, every
                // instance gets the name while the entry still reads "All (n)".
                this.UpdateNames(false);
                this.UpdateViewerOnly = false;
            }
            else
            {
                this.UpdateNames(true);
            }

        }

        /// <param name="updateAll">When false, the "All" item is left unchanged.</param>
        void UpdateNames(bool updateAll)
        {
            // Updating is raised so the label writes to the bound list do not count as a new
            // selection.
            Updating = true;
            for (int i = 0; i < this.Names.Count; i++)
            {
                // A single instance has no "All" entry, so list position i maps directly to
                // instance i.
                if (this.Instances.Count == 1)
                {
                    this.Names[i] = this.Instances[i].CalcPointsDefinition.Name;
                }
                else if (i == 0)
                {
                    if (updateAll)
                        this.Names[i] = $"All ({this.Instances.Count})";
                }
                else
                {
                    this.Names[i] = this.Instances[i - 1].CalcPointsDefinition.Name;
                }

            }
            Updating = false;
        }

        /// <summary>
        /// One spacing box sets region X, region Y and line spacing together, so a value of 2 makes
        /// region spacing (2,2) and line spacing 2. The designer sets this box to delayed updates.
        /// </summary>
        void txtPointsSpacing_ValueChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            var spacing = this.txtPointsSpacing.Value;
            UpdateAllDefinitions(d =>
            {
                var regionOptions = d.Options.RegionOptions.WithPointSpacing(new Vector2(spacing, spacing));
                var lineOptions = d.Options.LineOptions.WithPointSpacing(spacing);
                var options = d.Options.WithRegionOptions(regionOptions).WithLineOptions(lineOptions);
                d = d.WithOptions(options);
                return d;
            });
        }

        /// <summary>
        /// Changes only the Z of the region points offset. If any selected definition also has
        /// lines or scattered points, a tip first warns that only area-based points are affected.
        /// </summary>
        void txtWorkplaneOffset_ValueChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            // Lines or point positions on any selected instance trigger the warning.
            if (this.SelectedInstances.Any(i => i.CalcPointsSimpleDefinition.Geometry.Lines.Count() > 0 || i.CalcPointsSimpleDefinition.Geometry.PointPositions.Count() > 0))
            {
                Tooltips.AppliesToAreaBasedPointsOnly();
            }
            var offsetZ = this.txtWorkplaneOffset.Value;
            UpdateAllDefinitions(d =>
            {
                var offsets = d.Options.RegionOptions.PointsOffset.WithZ(offsetZ);
                var regionOptions = d.Options.RegionOptions.WithPointsOffset(offsets);
                var options = d.Options.WithRegionOptions(regionOptions);
                d = d.WithOptions(options);
                return d;
            });
        }

        /// <summary>
        /// Passes each definition's current metrics with the editor's checked and unchecked sets to
        /// Definition.SetMetrics, one definition at a time.
        /// </summary>
        void CalcPointsMetricEditor1_MetricsChanged(object sender, EventArgs e)
        {
            var checkedMetrics = this.CalcPointsMetricEditor1.CheckedMetrics;
            var uncheckedMetrics = this.CalcPointsMetricEditor1.UncheckedMetrics;

            UpdateAllDefinitions(d=>
            {
                d = d.WithMetrics(Core.CalcPoints.Definition.SetMetrics( d.Metrics, checkedMetrics, uncheckedMetrics));
                return d;
            });
        }

        void CalcPointsMetricEditor1_ViewMetricChanged(object sender, EventArgs e)
        {
            OnViewMetricChanged();
        }

        /// <summary>
        /// When the viewed light component is DiffuseIlluminance, choosing Illuminance in the
        /// editor shows PhotosyntheticPhotonFluxDensity instead. Any other choice, or any other
        /// component, is taken as chosen.
        /// </summary>
        void OnViewMetricChanged()
        {
            if (this.ViewLightComponent == Helios.HR_DisplayComponent.DiffuseIlluminance)
            {
                if (this.CalcPointsMetricEditor1.ViewMetric == Metric.Illuminance)
                    this.ViewMetric = Metric.PhotosyntheticPhotonFluxDensity;
                else
                    this.ViewMetric = this.CalcPointsMetricEditor1.ViewMetric;
            }
            else
            {
                this.ViewMetric = this.CalcPointsMetricEditor1.ViewMetric;
            }
        }

        /// <summary>
        /// Only a definite Checked or Unchecked state is written. Indeterminate leaves the selected
        /// definitions unchanged.
        /// </summary>
        void CalcPointsMetricEditor1_DaylightExteriorOptionChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            switch (CalcPointsMetricEditor1.DaylightExteriorCheckState)
            {
                case CheckState.Checked:
                case CheckState.Unchecked:
                    {
                        // The parameter is stored as bool text, "True" or "False", and the update
                        // is forced.
                        var value = (CalcPointsMetricEditor1.DaylightExteriorCheckState == CheckState.Checked).ToString();
                        UpdateAllDefinitions(d => d.WithCalculationParameters(d.CalculationParameters.SetItem(CalculationParameter.DaylightExterior, value)), forceUpdate: true);
                        break;
                    }
            }
        }

        /// <summary>
        /// The editor returns one options entry per selected instance. The index overload writes
        /// entry i back to instance i.
        /// </summary>
        void CalcPointsRegionOptionsEditor1_OptionsChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            var list = this.CalcPointsRegionOptionsEditor1.Options;

            UpdateAllDefinitions((d, i) => d.WithOptions(d.Options.WithRegionOptions(list[i])));
        }

        void CalcPointsLineOptionsEditor1_OptionsChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            var list = this.CalcPointsLineOptionsEditor1.Options;
            UpdateAllDefinitions((d, i) => d.WithOptions(d.Options.WithLineOptions(list[i])));
        }

        void CalcPointsPointOptionsEditor1_OptionsChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            var list = this.CalcPointsPointOptionsEditor1.Options;
            UpdateAllDefinitions((d, i) => d.WithOptions(d.Options.WithPointOptions(list[i])));
        }

        /// <summary>
        /// Refits the options container when the editor resizes itself, so the accordion does not
        /// cut off or pad the editor.
        /// </summary>
        void CalcPointsRegionOptionsEditor1_SizeChanged(object sender, EventArgs e)
        {
            this.ResizeAccordionContentContainer(ContentRegionOptions);
            this.AccordionMain.Refresh();
        }

        void CalcPointsLineOptionsEditor1_SizeChanged(object sender, EventArgs e)
        {
            this.ResizeAccordionContentContainer(ContentLineOptions);
            this.AccordionMain.Refresh();
        }

        void CalcPointsPointOptionsEditor1_SizeChanged(object sender, EventArgs e)
        {
            this.ResizeAccordionContentContainer(ContentPointOptions);
            this.AccordionMain.Refresh();
        }

        /// <summary>
        /// Rebuilds each selected definition's layers from the four mode checkboxes. A box left
        /// Indeterminate still reports Checked as true, so it adds its layer to every selected
        /// definition.
        /// </summary>
        void chkGeneralUseMode_CheckedChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            var mode = GetModes();
            // Each set flag becomes its name; for example, Default|Daylighting gives the layers
            // "Default" and "Daylighting".
            var layers = mode.GetEnumFlags().Select(mode => mode.ToString());
            UpdateAllDefinitions(d => d.WithLayers(layers));
        }

        /// <summary>
        /// Starts from None and sets one flag per checked mode box.
        /// </summary>
        CalculationMode GetModes()
        {
            var mode = CalculationMode.None;
            mode = mode.SetEnumFlag(CalculationMode.Default, chkDefaultMode.Checked);
            mode = mode.SetEnumFlag(CalculationMode.Emergency, chkEmergencyMode.Checked);
            mode = mode.SetEnumFlag(CalculationMode.Daylighting, chkDaylightingMode.Checked);
            mode = mode.SetEnumFlag(CalculationMode.Horticulture, chkHorticultureMode.Checked);
            return mode;
        }

        /// <summary>
        /// Any change to a view toggle, including unchecking, sets ViewMode to that toggle's mode
        /// and redraws.
        /// </summary>
        void chkViewGeneralUseMode_CheckedChanged(object sender, EventArgs e)
        {
            this.ViewMode = CalculationMode.Default;
        }

        void chkViewEmergencyMode_CheckedChanged(object sender, EventArgs e)
        {
            this.ViewMode = CalculationMode.Emergency;
        }

        void chkViewDaylightingMode_CheckedChanged(object sender, EventArgs e)
        {
            this.ViewMode = CalculationMode.Daylighting;
        }

        void chkViewPPFDMode_CheckChanged(object sender, EventArgs e)
        {
            this.ViewMode = CalculationMode.Horticulture;
        }

        /// <summary>
        /// The current boundaries are stored first as the starting selection for the pick. The form
        /// then hides until CalcPoints_Load runs again.
        /// </summary>
        void btnSelectRegions_Click(object sender, EventArgs e)
        {
            if (!this.SelectionIsSingleLevelHostedInstance) return;
            this.SelectedBoundaryElements = this.SelectedInstances.Single().AssociatedBoundaryElements;
            HideDialogForSelection(SelectionMode.Boundary);
        }
        void btnSelectLines_Click(object sender, EventArgs e)
        {
            if (!this.SelectionIsSingleLevelHostedInstance) return;
            this.SelectedLineElements = this.SelectedInstances.Single().AssociatedLineElements;
            HideDialogForSelection(SelectionMode.Line);
        }

        /// <summary>
        /// The ref argument is not written here. The picked value returns through
        /// SelectedBoundaryOrigin and CalcPoints_Load, and the aiming handlers below use
        /// SelectedMeterAimingParameter the same way.
        /// </summary>
        void CalcPointsRegionOptionsEditor1_SelectOrigin(ref Vector3 point)
        {
            HideDialogForSelection(SelectionMode.BoundaryOrigin);
        }

        void CalcPointsRegionOptionsEditor1_SelectMeterAimingDirection(ref Vector3 direction)
        {
            HideDialogForSelection(SelectionMode.BoundaryMeterAimingDirection);
        }

        void CalcPointsRegionOptionsEditor1_SelectMeterAimingPoint(ref Vector3 aimingPoint)
        {
            HideDialogForSelection(SelectionMode.BoundaryMeterAimingPoint);
        }

        void CalcPointsLineOptionsEditor1_SelectMeterAimingDirection(ref Vector3 direction)
        {
            HideDialogForSelection(SelectionMode.LineMeterAimingDirection);
        }

        void CalcPointsLineOptionsEditor1_SelectMeterAimingPoint(ref Vector3 aimingPoint)
        {
            HideDialogForSelection(SelectionMode.LineMeterAimingPoint);
        }

        void CalcPointsPointOptionsEditor1_SelectMeterAimingDirection(ref Vector3 direction)
        {
            HideDialogForSelection(SelectionMode.PointMeterAimingDirection);
        }

        void CalcPointsPointOptionsEditor1_SelectMeterAimingPoint(ref Vector3 aimingPoint)
        {
            HideDialogForSelection(SelectionMode.PointMeterAimingPoint);
        }
        /// <summary>
        /// Saves the first selected instance's definition, with its mask ids removed, as the
        /// default for that instance's hosting type. The other selected instances are ignored.
        /// </summary>
        void btnSaveDefaults_Click(object sender, EventArgs e)
        {
            var provider = GetSettingsProvider();
            var options = this.SelectedInstances.First().CalcPointsSimpleDefinition.Options.WithMaskIds(null);
            var defaultDefinition = this.SelectedInstances.First().CalcPointsSimpleDefinition.WithOptions(options);
            provider.Save(defaultDefinition, Core.Serialization.Mode.JsonDotNetJson);

            BasicHint.Show("Defaults saved".LocalizeOrDefault());
        }

        /// <summary>
        /// Clears the stored defaults and applies factory layers, metrics and options to the
        /// selected definitions. Names and geometry are kept.
        /// </summary>
        void btnResetDefaults_Click(object sender, EventArgs e)
        {
            var provider = GetSettingsProvider();
            // Factory values use the workplane settings type and the active view's calc points
            // metric.
            var factoryDefaultDefinition = GetDefaultSimpleDefinition(this.Doc.ActiveView.GetCalcPointsMetric(), ElumToolsSettingsType.CalcPointsWorkplane);
            // Saving null clears the stored defaults in the provider.
            provider.Save(null, Core.Serialization.Mode.JsonDotNetJson);

            UpdateAllDefinitions(d => d.WithLayers(factoryDefaultDefinition.Layers)
                                       .WithMetrics(factoryDefaultDefinition.Metrics)
                                       .WithOptions(factoryDefaultDefinition.Options)
                                       , forceUpdate: false);

            BasicHint.Show("Defaults reset".LocalizeOrDefault());
        }

        #endregion


        #region " Defaults "

        /// <summary>
        /// Face-hosted first instances use the face-hosted grid settings, and all others use the
        /// level-hosted workplane settings.
        /// </summary>
        ValrefenSettingsProvider<SimpleDefinition> GetSettingsProvider()
        {
            var providerType = this.SelectedInstances.First().IsFaceHosted ? ElumToolsSettingsType.FaceHostedCalcPointsGrid : ElumToolsSettingsType.LevelHostedCalcPointsWorkplane;
            var info = providerType.GetSettingsProviderInfo();
            var provider = new ValrefenSettingsProvider<SimpleDefinition>(info);
            return provider;
        }

        /// <summary>
        /// Returns a stored full definition if one exists. Otherwise it applies stored options to
        /// the factory definition, or returns the factory definition alone when neither is stored.
        /// </summary>
        public static SimpleDefinition GetOrLoadDefaultSimpleDefinition(Metric metric, ElumToolsSettingsType defaultCalcPointSettings)
        {
            var info = defaultCalcPointSettings.GetSettingsProviderInfo();
            var provider = new ValrefenSettingsProvider<SimpleDefinition>(info);
            var definition = provider.LoadIfAvailable(Core.Serialization.Mode.JsonDotNetJson);

            if (definition is not null) return definition;

            var optionsProvider = new ValrefenSettingsProvider<SimpleOptions>(info);
            var options = optionsProvider.LoadIfAvailable(Core.Serialization.Mode.JsonDotNetJson);

            if (options is not null)
            {
                return GetDefaultSimpleDefinition(metric, defaultCalcPointSettings).WithOptions(options);
            }
            else
            {
                return GetDefaultSimpleDefinition(metric, defaultCalcPointSettings);
            }

        }

        /// <summary>
        /// Builds an unnamed factory definition with empty geometry, the given metric and all four
        /// calculation modes as layers. Only spacing and boundary offset depend on the settings
        /// type.
        /// </summary>
        public static SimpleDefinition GetDefaultSimpleDefinition(Metric metric, ElumToolsSettingsType defaultCalcPointSettings)
        {
            Valrefen.Core.CalcPoints.SimpleOptions options = null;
            switch (defaultCalcPointSettings)
            {
                case ElumToolsSettingsType.CalcPointsGeneral:
                case ElumToolsSettingsType.CalcPointsProjected:
                case ElumToolsSettingsType.CalcPointsWorkplane:
                    options = new Core.CalcPoints.SimpleOptions();
                    break;
                // Topography uses spacing 10 for region X, region Y and lines.
                case ElumToolsSettingsType.CalcPointsTopography:
                    options = new Core.CalcPoints.SimpleOptions();
                    options = options.WithRegionOptions(options.RegionOptions.WithPointSpacing(new Vector2(10, 10)))
                                     .WithLineOptions(options.LineOptions.WithPointSpacing(10));
                    break;
                // Stairs use spacing 0.5 and a region boundary offset of 0.5.
                case ElumToolsSettingsType.CalcPointsStairs:
                    options = new Core.CalcPoints.SimpleOptions();
                    options = options.WithRegionOptions(options.RegionOptions.WithPointSpacing(new Vector2(0.5, 0.5))
                                                                             .WithBoundaryOffset(0.5))
                                     .WithLineOptions(options.LineOptions.WithPointSpacing(0.5));
                    break;
                default:
                    options = new Core.CalcPoints.SimpleOptions();
                    break;
            }
            // Gives the four layers "Default", "Daylighting", "Emergency" and "Horticulture".
            var defaultLayers = (CalculationMode.Default | CalculationMode.Daylighting | CalculationMode.Emergency | CalculationMode.Horticulture).GetEnumFlags().Select(mode => mode.ToString());
            return new Core.CalcPoints.SimpleDefinition(name: "", id: "", defaultLayers, metric, new SimpleGeometry(), options);
        }

        #endregion

        #region " Accordion "


        /// <summary>
        /// Setting DialogResult on a modal form ends its ShowDialog loop, returning Retry to the
        /// caller, while the stored mode names the pending pick.
        /// </summary>
        void HideDialogForSelection(SelectionMode mode)
        {
            this.SelectMode = mode;
            this.DialogResult = DialogResult.Retry;
            this.Hide();
        }

        /// <summary>
        /// The reset button reapplies each definition unchanged but forces both update and
        /// invalidation. This clears series, results and result parameters, and UpdateForm then
        /// regenerates geometry.
        /// </summary>
        void AccordionMain_ContextButtonClick(object sender, ContextItemClickEventArgs e)
        {
            if (e.Item.Name == "btnContextResetCalcPoints")
            {
                UpdateAllDefinitions(d => d, forceUpdate: true, forceInvalidate: true);
            }
        }

        /// <summary>
        /// Hides the reset button unless at least one selected instance has results. It is skipped
        /// until construction has finished.
        /// </summary>
        void AccordionMain_ContextButtonCustomize(object sender, AccordionControlContextButtonCustomizeEventArgs e)
        {
            if (!this.Initialized) return;
            if (e.ContextItem.Name == "btnContextResetCalcPoints")
            {
                var anyResults = this.SelectedInstances.Any(i => i.CalcPointsResults != null && i.CalcPointsResults.Results.Count() > 0);
                e.ContextItem.Visibility = anyResults ? ContextItemVisibility.Auto : ContextItemVisibility.Hidden;
            }
        }

        #endregion

        #region " Statistics Grid "

        /// <summary>
        /// Applies edited range limits from the grid to the single selected instance's
        /// points-in-range parameters, for the current mode and metric.
        /// </summary>
        void prpStatistics_CellValueChanged(object sender, EventArgs e)
        {
            var distinctInstance = this.SelectedInstances.SingleOrDefaultIfMultiple();
            //Assume cannot get to this method if not a single element.

            var statsView = (StatisticsWrapper)this.prpStatistics.SelectedObject;
            // The limits are converted from display units back to Revit database units before they
            // are written.
            var display = new StatisticsWrapper(statsView.Statistics);
            display.RangeMaximum = display.RangeMaximum.ConvertUnits(this.ViewMetric.DisplayUnits(this.IlluminanceUnits), this.ViewMetric.RevitDatabaseUnits());
            display.RangeMinimum = display.RangeMinimum.ConvertUnits(this.ViewMetric.DisplayUnits(this.IlluminanceUnits), this.ViewMetric.RevitDatabaseUnits());
            var stats = display.Statistics;
            distinctInstance.SetPointsInRangeParameters(this.ViewMode, this.ViewMetric, stats.Options);
        }

        #endregion

        /// <summary>
        /// The mask elements and categories currently chosen for the dialog. They are turned into
        /// mask ids whenever they change.
        /// </summary>
        public IEnumerable<Element> MaskElements { get; set; }
        public IEnumerable<Category> MaskCategories { get; set; }

        #region " Masking "

        /// <summary>
        /// Hides the dialog for a pick; the mask ids are rebuilt in CalcPoints_Load.
        /// </summary>
        void btnSelectTargets_Click(object sender, EventArgs e)
        {
            HideDialogForSelection(SelectionMode.MaskElements);
        }

        void btnMaskCategoryForms_Click(object sender, EventArgs e)
        {
            HandleMaskCategories();
        }

        /// <summary>
        /// Opens the category picker with the current mask categories preselected. On OK, the
        /// categories marked as targets replace MaskCategories. The geometry lists and every
        /// selected definition's mask ids are then rebuilt.
        /// </summary>
        void HandleMaskCategories()
        {
            using var form = new CategorySelectionForm("Select Mask Categories", this.Doc.Document, this.MaskCategories.EmptyIfNullValrefen().Select(x => x.Id).ToHashSet(), true);
            form.ShowDialog();

            if (form.DialogResult == DialogResult.OK)
            {
                this.MaskCategories = form.CategoryElements.Where(x => x.IsTarget).Select(x => x.Category);

                this.HandleAccordionGeometryChanges();

                // Mask ids combine element UniqueIds with "Category_<id>" entries. The mask region
                // is set to null so the old one is not reused.
                UpdateAllDefinitions(d =>
                {
                    var allElements = this.MaskElements?.Select(x => x.UniqueId);
                    var allCats = this.MaskCategories?.Select(x => x.Id.Value).Select(x => $"Category_{x}");
                    d = d.WithGeometry(d.Geometry.WithMaskRegion(null));
                    var options = d.Options.WithMaskIds(allElements.Concat(allCats).ToHashSet());
                    d = d.WithOptions(options);
                    return d;
                });
            }
        }

        /// <summary>
        /// Sets the search distance on every selected definition and drops its cached mask region.
        /// The box uses delayed updates.
        /// </summary>
        void txtMaskSearchDistance_ValueChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            UpdateAllDefinitions(d =>
            {
                d = d.WithGeometry(d.Geometry.WithMaskRegion(null));
                d = d.WithOptions(d.Options.WithMaskSearchDistance(this.txtMaskSearchDistance.Value));
                return d;
            });
        }

        /// <summary>
        /// Sets the region mask offset on every selected definition and drops its cached mask
        /// region.
        /// </summary>
        void txtMaskOffset_ValueChanged(object sender, EventArgs e)
        {
            if (this.Updating) return;
            UpdateAllDefinitions(d =>
            {
                d = d.WithGeometry(d.Geometry.WithMaskRegion(null));
                d = d.WithOptions(d.Options.WithRegionOptions(d.Options.RegionOptions.WithMaskOffset(this.txtMaskOffset.Value)));
                return d;
            });
        }

        #endregion


        #region " Other "
        /// <summary>
        /// Renames each selected instance from the model, then forces SyncName on so later geometry
        /// picks keep the names in sync. The list labels and name box are refreshed afterward.
        /// </summary>
        void btnSyncName_Click(object sender, EventArgs e)
        {
            foreach (var instance in this.SelectedInstances)
            {
                instance.SyncName();
            }

            UpdateAllDefinitions(d => d.WithOptions(d.Options.WithSyncName(true)), forceUpdate: true);
            this.UpdateNames(true);
            this.txtName.Text = this.Names[this.SelectedIndex];
        }

        /// <summary>
        /// Re-enables the preview. If the spacing passes validation, a forced update refreshes the
        /// form and regenerates any missing geometry.
        /// </summary>
        void btnRefreshViewer_Click(object sender, EventArgs e)
        {
            if (this.Updating) return;
            this.ViewerDisabled = false;
            if (ValidateSpacing())
            {
                UpdateAllDefinitions(d => d, forceUpdate: true);
            }
        }

        /// <summary>
        /// A positive spacing from the validator is accepted and applied to region X, region Y and
        /// lines on every selected definition. Zero or less returns false and changes nothing.
        /// </summary>
        bool ValidateSpacing()
        {
            var newSpacing = CalcPointsSpacingValidator.ValidateCountAndSpacing(SelectedInstances.Select(x => x.CalcPointsSimpleDefinition), this.LengthUnits);
            if (newSpacing > 0)
            {
                UpdateAllDefinitions(d =>
                {
                    var regionOptions = d.Options.RegionOptions.WithPointSpacing(new Vector2(newSpacing, newSpacing));
                    var lineOptions = d.Options.LineOptions.WithPointSpacing(newSpacing);
                    var options = d.Options.WithRegionOptions(regionOptions).WithLineOptions(lineOptions);
                    d = d.WithOptions(options);
                    return d;
                });
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// When the spacing passes, the result becomes Retry with SelectMode UpdateSpacing. The
        /// next CalcPoints_Load answers that mode with UpdateForm.
        /// </summary>
        void btnOK_Click(object sender, EventArgs e)
        {
            this.ViewerDisabled = false;
            if (ValidateSpacing())
            {
                SelectMode = SelectionMode.UpdateSpacing;
                DialogResult = DialogResult.Retry;
            }

        }

        #endregion


        /// <summary>
        /// Modes stored in SelectMode before the dialog hides for a pick. CalcPoints_Load acts on
        /// Boundary, Line, the meter-aiming modes, BoundaryOrigin, MaskElements and UpdateSpacing,
        /// and makes no changes for any other value.
        /// </summary>
        public enum SelectionMode
        {
            None,
            Boundary,
            Line,
            BoundaryMeterAimingDirection,
            BoundaryMeterAimingPoint,
            LineMeterAimingDirection,
            LineMeterAimingPoint,
            PointMeterAimingDirection,
            PointMeterAimingPoint,
            BoundaryOrigin,
            TargetElements,
            ExcludeElements,
            MaskElements,
            UpdateSpacing,
            ExcludeElement,
            Footprints,
            GridDirAimingDirection,
            GridDirAimingPoint,
            MaskingDirection,
            MaskingElement,
            MaskingPoint,
            MeterAimGrid,
            MeterAimLineGrid,
            MeterAimLineLuminaire,
            MeterAimLuminaire,
            MeterAimPointGrid,
            MeterAimPointLuminaire,
            MeterAimingDirection,
            MeterAimingPoint,
            Origin,
            ReferenceCategoryGeometry,
            Region,
            TargetElement,
            Targets,
        }
    }
}
