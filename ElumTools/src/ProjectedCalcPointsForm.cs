/*
 * Edits projected calculation-point definitions for the selected instances and keeps the form's
 * controls and 3D viewer in step with them. Target, exclude and mask choices are listed in the
 * accordion and can be written into each definition's option id sets. Each definition change goes
 * through UpdateAllDefinitions and UpdateDefinition, which store a new definition only when it
 * differs and clear cached series and results when the change needs regeneration. UpdateForm then
 * regenerates instances with no series, refreshes the controls under the Updating guard, and
 * redraws the viewer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using DevEx = DevExpress.XtraBars.Navigation;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using Valrefen.Revit;
using Valrefen.UI;
using Valrefen.UI.OpenGL;

namespace ElumTools;

public partial class ProjectedCalcPointsForm : ValrefenForm
{
    /// <summary>
    /// Lists footprint names, targets, excludes and masks in the accordion. When updateDefinitions
    /// is true and LoadedCount is above zero, it also writes the chosen ids into every selected
    /// definition. Each caption gets its count appended to its current text, so a caption X with 3
    /// boundaries becomes "X (3)".
    /// </summary>
    private void HandleAccordionGeometryChanges(bool updateDefinitions)
    {
        // BeginUpdate batches the text and caption changes until EndUpdate below, so the accordion
        // redraws once.
        AccordionMain.BeginUpdate();
        // The query is lazy and runs twice, once for Count and once for Join.
        IEnumerable<string> values = SelectedInstances
            .SelectMany((CalcPointsDefinitionInstance i) => i.AssociatedBoundaryElements)
            .Select((BoundaryElement e) => e.Element.Element.FullName());
        AccordionFootprints.Text = $"{AccordionFootprints.Text} ({values.Count()})";
        txtFootprints.Text = string.Join(Environment.NewLine, values);

        // The display uses full element and category names, while the definition update below uses
        // unique link ids and category ids.
        IEnumerable<string> includeElements = TargetElements.EmptyIfNullValrefen().Select((ElementInfo x) => x.Element.FullName());
        IEnumerable<string> includeCategories = TargetCategories.EmptyIfNullValrefen().Select((Category x) => x.FullName());
        IEnumerable<string> excludeElements = ExcludeElements.EmptyIfNullValrefen().Select((ElementInfo x) => x.Element.FullName());
        IEnumerable<string> excludeCategories = ExcludeCategories.EmptyIfNullValrefen().Select((Category x) => x.FullName());
        IEnumerable<string> maskElements = MaskElements.EmptyIfNullValrefen().Select((ElementInfo x) => x.Element.FullName());
        IEnumerable<string> maskCategories  = MaskCategories.EmptyIfNullValrefen().Select((Category x) => x.FullName());

        // Display the targets/excludes/masks        
        tabControlTargetElements.TabPages[0].Text = $"{tabControlTargetElements.TabPages[0].Text} ({includeElements.Count() + includeCategories.Count()})";
        // Tab 1 holds excludes and tab 2 holds masks. Each caption shows elements plus categories,
        // so 2 elements and 1 category give " (3)".
        tabControlTargetElements.TabPages[1].Text = $"{tabControlTargetElements.TabPages[1].Text} ({excludeElements.Count() + excludeCategories.Count()})";
        tabControlTargetElements.TabPages[2].Text = $"{tabControlTargetElements.TabPages[2].Text} ({maskElements.Count() + maskCategories.Count()})";

        // Only the target box gets the "All" placeholder; empty exclude and mask lists leave their
        // boxes blank.
        if (includeElements.Count() == 0 && includeCategories.Count() == 0)
        {
            txtTargetElements.Text = "All";
        }
        else
        {
            txtTargetElements.Text = string.Join(Environment.NewLine, includeElements.Concat(includeCategories));
        }
        txtExcluded.Text = string.Join(Environment.NewLine, excludeElements.Concat(excludeCategories));
        txtMasking.Text = string.Join(Environment.NewLine, maskElements.Concat(maskCategories));

        AccordionTargets.Expanded = true;
        AccordionMain.EndUpdate();
        AccordionMain.Refresh();

        // Callers pass false to refresh only the display, without touching any definition.
        if (LoadedCount > 0 && updateDefinitions)
        {
            UpdateAllDefinitions((ProjectedDefinition d) =>
            {
                IEnumerable<string> targets = TargetElements?.Select((ElementInfo x) => x.UniqueLinkId);
                IEnumerable<string> targetCategories = TargetCategories?.Select((Category x) => x.Id.Value).Select((long x) => $"Category_{x}").ToList();
                var excludes = ExcludeElements?.Select((ElementInfo x) => x.UniqueLinkId).ToHashSet();
                var excludeCategorys = ExcludeCategories?.Select((Category x) => x.Id.Value).Select((long x) => $"Category_{x}").ToList();
                var masks = MaskElements?.Select((ElementInfo x) => x.UniqueLinkId).ToList();
                var maskCategories = MaskCategories?.Select((Category x) => x.Id.Value).Select((long x) => $"Category_{x}").ToList();
                // Each list is null when its property is null, and counts as empty. Category ids
                // become "Category_<id>" so category entries share one id set with element ids;
                // category 42 becomes "Category_42".
                ProjectedOptions options = d.Options.WithTargetIds(targets.EmptyIfNullValrefen().Concat(targetCategories.EmptyIfNullValrefen()).ToHashSet()).WithExcludeIds(excludes.EmptyIfNullValrefen().Concat(excludeCategorys.EmptyIfNullValrefen()).ToHashSet()).WithMaskIds(masks.EmptyIfNullValrefen().Concat(maskCategories.EmptyIfNullValrefen()).ToHashSet());
                // The returned definition goes back to UpdateAllDefinitions. There it is compared
                // with the current one, so ids that did not change leave the instance alone.
                d = d.WithOptions(options);
                return d;
            }, forceUpdate: false, forceInvalidate: false);
        }
    }
    public IReadOnlyList<CalcPointsDefinitionInstance> Instances { get; private set; }

    /// <summary>
    /// Built on the first get and then cached, so the six accordion elements must already exist
    /// when it is first read.
    /// </summary>
    private IEnumerable<DevEx.AccordionControlElement> AccordionControlElements
    {
        get
        {
            if (_AccordionControlElements == null)
            {
                _AccordionControlElements = [
                    AccordionGeneral,
                    AccordionGeneralGeneral,
                    AccordionGeneralMetrics,
                    AccordionGeneralModes,
                    AccordionStatistics,
                    AccordionFootprints];
            }

            return _AccordionControlElements;
        }
    }

    /// <summary>
    /// Runs the updater on each selected definition and stores each result through
    /// UpdateDefinition. UpdateForm runs once after all instances, not once per instance.
    /// </summary>
    private void UpdateAllDefinitions(Func<ProjectedDefinition, ProjectedDefinition> updater, bool forceUpdate = false, bool forceInvalidate = false)
    {
        foreach (CalcPointsDefinitionInstance instance in SelectedInstances)
        {
            ProjectedDefinition definition = updater((ProjectedDefinition)instance.CalcPointsDefinition);
            // Copies SimpleDefinition.Layers onto the result before the comparison. The indexed
            // overload below skips this step.
            definition = (ProjectedDefinition)definition.WithLayers(definition.SimpleDefinition.Layers);
            UpdateDefinition(definition, instance, forceUpdate, forceInvalidate);
        }
        UpdateForm();
    }

    /// <summary>
    /// Gives the updater each instance's position in SelectedInstances, so each instance can get
    /// its own value. This overload never forces invalidation.
    /// </summary>
    private void UpdateAllDefinitions(Func<ProjectedDefinition, int, ProjectedDefinition> updater, bool forceUpdate = false)
    {
        // num is the last index. An empty selection gives -1, so the loop is skipped but
        // UpdateForm still runs.
        int num = SelectedInstances.Count - 1;
        
        for (int index = 0; index <= num; index++)
        {
            CalcPointsDefinitionInstance instance = SelectedInstances[index];
            ProjectedDefinition definition = updater((ProjectedDefinition)instance.CalcPointsDefinition, index);
            UpdateDefinition(definition, instance, forceUpdate, false);
        }
        
        UpdateForm();
    }

    private void UpdateDefinition(ProjectedDefinition definition, CalcPointsDefinitionInstance instance, bool forceUpdate, bool forceInvalidate)
    {
        // Worked out from the old definition before the assignment below replaces it; computing it
        // later would compare the new definition with itself.
        var invalidate = SeriesInvalidate((ProjectedDefinition)instance.CalcPointsDefinition, definition);

        // An equivalent definition without forceUpdate changes nothing, and forceInvalidate is
        // then ignored too.
        if (forceUpdate || !DefinitionsAreEquivalent((ProjectedDefinition)instance.CalcPointsDefinition, definition))
        {
            instance.CalcPointsDefinition = definition;

            // Clearing the series makes UpdateForm count this instance as invalid and regenerate
            // its geometry. The results parameters are reset inside a Revit transaction on the
            // instance's document.
            if (forceInvalidate || invalidate)
            {
                instance.CalcPointsSeries = null;
                instance.CalcPointsResults = null;
                RevitTransactionWrapper.InvokeTransaction(instance.Instance.Document, () => instance.UpdateResultsParameters(true), "Reset Results Parameters", "Could not reset results parameters.");
            }
        }
    }

    /// <summary>
    /// Null names count as "", and layers are compared as sets, so order and duplicates do not
    /// matter. If a's Options is null, the ?. chain gives null rather than false, so that check
    /// passes.
    /// </summary>
    private bool DefinitionsAreEquivalent(ProjectedDefinition a, ProjectedDefinition b)
    {
        if ((a.Name ?? "") != (b.Name ?? "")) return false;
        else if (a.SimpleDefinition.Metrics != b.SimpleDefinition.Metrics) return false;
        else if (!a.Layers.SetEquals(b.Layers)) return false;
        else if (a?.Options?.Equals(b?.Options) == false) return false;
        else if (!SimpleOptions.OptionsAreEquivalent(a?.SimpleDefinition.Options, b?.SimpleDefinition.Options)) return false;
        else return true;
    }

    /// <summary>
    /// Returns true only when something is taken away or the options differ. Adding metrics or
    /// layers alone keeps the series. For example, flags {A, B} to {A, B, C} gives false, but {A,
    /// B} to {A} gives true.
    /// </summary>
    private bool SeriesInvalidate(ProjectedDefinition existing, ProjectedDefinition updated)
    {
        var existingEnumFlags = existing.SimpleDefinition.Metrics.GetEnumFlags();
        var updatedEnumFlags = updated.SimpleDefinition.Metrics.GetEnumFlags();
        foreach (var existingMetric in existingEnumFlags)
        {
            if (!updatedEnumFlags.Contains(existingMetric)) return true;
        }

        foreach (var existingLayer in existing.Layers)
        {
            if (!updated.Layers.Contains(existingLayer)) return true;
        }

        // Uses Equals here, while DefinitionsAreEquivalent compares the simple options with
        // SimpleOptions.OptionsAreEquivalent.
        if (existing?.Options?.Equals(updated?.Options) == false) return true;
        if (existing?.SimpleDefinition?.Options?.Equals(updated?.SimpleDefinition?.Options) == false) return true;

        return false;
    }

    private void UpdateForm()
    {
        bool ownsUpdating = false;
        try
        {
            IReadOnlyList<CalcPointsDefinitionInstance> instances = SelectedInstances;
            // Lazy: the condition is checked while the loop below runs, against each instance's
            // current series.
            IEnumerable<CalcPointsDefinitionInstance> invalidInstances = instances.Where((i) =>
            {
                if (i.CalcPointsSeries == null) return true;
                if (i.CalcPointsSeries.Series.IsNullOrEmptyValrefen()) return true;
                else return false;
            });

            // With the viewer disabled, no geometry is regenerated and the controls are not
            // refreshed; only the viewer is updated.
            if (!ViewerDisabled)
            {
                foreach (CalcPointsDefinitionInstance instance in invalidInstances)
                {
                    // The form stays disabled while each instance's geometry is regenerated, and
                    // every branch below enables it again.
                    Enabled = false;
                    var successfull = instance.UpdateCalcPointsLevelHostedGeometry(true, true, null);
                    if (!successfull)
                    {
                        // A failure with nothing loaded cancels and closes the form. Otherwise the
                        // viewer is disabled and the loop goes on with the remaining invalid
                        // instances.
                        if (LoadedCount == 0)
                        {
                            Enabled = true;
                            DialogResult = System.Windows.Forms.DialogResult.Cancel;
                            Close();
                            return;
                        }
                        else
                        {
                            Enabled = true;
                            ViewerDisabled = true;
                        }
                    }
                    else
                    {
                        Enabled = true;
                    }
                }
            }
            else
            {
                UpdateViewer();
                return;
            }

            // This guard stops re-entry when setting control values raises change events that call
            // back into UpdateForm. An exception resets it to false in the handler below, so
            // later calls are not blocked.
            if (Updating) return;
            // ownsUpdating makes the catch clear only a flag set by this call. An exception before
            // this line leaves an outer call's flag alone.
            Updating = true;
            ownsUpdating = true;

            // With UpdateViewerOnly set, the control values are left as they are and only the
            // viewer is redrawn.
            if (!UpdateViewerOnly)
            {
                {
                    CalcPointsMetricEditor1.UpdateControl(instances.Select(i => i.CalcPointsSimpleDefinition));
                    // Each mode checkbox is checked or cleared when every instance agrees, and
                    // indeterminate when they differ.
                    UpdateCheckbox(chkDefaultMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Default.ToString())));
                    UpdateCheckbox(chkEmergencyMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Emergency.ToString())));
                    UpdateCheckbox(chkDaylightingMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Daylighting.ToString())));
                    UpdateCheckbox(chkHorticultureMode, instances.Select(i => i.CalcPointsDefinition.Layers.Contains(CalculationMode.Horticulture.ToString())));

                    var simpleOptions = instances.Select(i => i.CalcPointsSimpleDefinition.Options);
                    Vector2 values = simpleOptions.Select(i => i.RegionOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();
                    var d5 = simpleOptions.Select(i => i.LineOptions.PointSpacing).Distinct().SingleOrDefaultIfMultiple();
                    if (values != null && d5 != 0.0 && values.X == d5 && values.Y == d5)
                    {
                        txtPointsSpacing.Value = d5;
                        txtPointsSpacing.ShowText = true;
                    }
                    else
                    {
                        txtPointsSpacing.Value = 0.0;
                        txtPointsSpacing.ShowText = false;
                    }

                    UpdateCheckbox(chkMultipleIntersectionsEnabled, instances.Select(i => ((ProjectedDefinition)i.CalcPointsDefinition).Options.MultipleIntersectionsEnabled));
                    UpdateTextbox(txtWorkplaneOffset, instances.Select(i => i.CalcPointsSimpleDefinition.Options.RegionOptions.PointsOffset.Z));
                    UpdateCheckbox(chkMaximumProjectionDistance, instances.Select(i => ((ProjectedDefinition)i.CalcPointsDefinition).Options.ApplyMaximumProjectionDistance));
                    UpdateTextbox(txtMaximumProjectionDistance, instances.Select(i => ((ProjectedDefinition)i.CalcPointsDefinition).Options.MaximumProjectionDistance));
                    // In WinForms, Checked is also true for an indeterminate checkbox, so a mixed
                    // selection leaves the distance box enabled.
                    txtMaximumProjectionDistance.Enabled = chkMaximumProjectionDistance.Checked;
                    CalcPointsRegionOptionsEditor1.Options = instances.Select(i => i.CalcPointsSimpleDefinition.Options.RegionOptions).ToList();
                }

                AccordionMain.Refresh();
            }

            UpdateViewer();
            // Only reached on the normal path; the early returns above end before the flag is set.
            Updating = false;
        }
        catch (Exception exception)
        {
            if (ownsUpdating) Updating = false;
            exception.Log("OnDefinitionChanged");
        }
    }
    /// <summary>
    /// One distinct value is shown. Mixed values hide the text and keep the first value. An empty
    /// sequence makes First throw InvalidOperationException, which UpdateForm's handler logs.
    /// </summary>
    private void UpdateTextbox(ValrefenNumericTextbox textbox, IEnumerable<double> values)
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
    /// Mixed values, and also an empty sequence (count 0), leave the checkbox indeterminate.
    /// </summary>
    private void UpdateCheckbox(System.Windows.Forms.CheckBox checkbox, IEnumerable<bool> values)
    {
        var distinct = values.Distinct();
        if (distinct.Count() == 1)
        {
            checkbox.Checked = distinct.First();
        }
        else
        {
            checkbox.CheckState = System.Windows.Forms.CheckState.Indeterminate;
        }
    }


    /// <summary>
    /// Every set redraws the viewer, even when the value is unchanged.
    /// </summary>
    public CalculationMode ViewMode
    {
        get => _ViewMode;
        set
        {
            _ViewMode = value;
            UpdateViewer();
        }
    }

    public Metric ViewMetric
    {
        get => _ViewMetric;
        set
        {
            _ViewMetric = value;
            UpdateViewer();
        }
    }

    public HR_DisplayComponent ViewLightComponent
    {
        get => _ViewLightComponent;
        set
        {
            _ViewLightComponent = value;
            UpdateViewer();
        }
    }

    /// <summary>
    /// Rebuilds the viewer from scratch. ViewerInitialized stays false until setup ends, and
    /// clearing the panel removes btnRefreshViewer, so it is added again after the new viewer.
    /// </summary>
    private void InitializeViewer()
    {
        ViewerInitialized = false;
        pnlViewer.Controls.Clear();
        Viewer1 = new Viewer();
        pnlViewer.Controls.Add(Viewer1);
        pnlViewer.Controls.Add(btnRefreshViewer);
        Viewer1.Dock = System.Windows.Forms.DockStyle.Fill;
        Viewer1.ViewRenderer.DisplaySettings.LengthUnits = LengthUnits;
        Viewer1.ViewToolbarVisible = true;
        Viewer1.StatusToolbarVisible = true;
        Viewer1.Projection = ViewProjection.Perspective;
        Viewer1.SetDefaultView(DefaultView.AboveNorthWest, true);
        Viewer1.set_CommandVisible(ViewerCommand.RoomTool, false);
        Viewer1.set_CommandVisible(ViewerCommand.ShopDrawingTool, false);
        Viewer1.set_CommandVisible(ViewerCommand.SectionTool, false);
        Viewer1.set_CommandVisible(ViewerCommand.PanTool, false);
        Viewer1.set_CommandVisible(ViewerCommand.DistanceTool, false);
        Viewer1.set_CommandVisible(ViewerCommand.LeasableAreaTool, false);
        Viewer1.set_CommandVisible(ViewerCommand.PlanarFaceTool, false);
        Viewer1.ScaleToDpi(DpiFactor);
        ViewerInitialized = true;
    }
}
