/*
 * Draws the preview of the selected projected calc-point instances and turns edits in the form's
 * option controls into changes to their definitions. UpdateViewer builds a new scene from each
 * instance's results, boundary outlines and context geometry, then adds either the metric label or
 * a "Preview Unavailable" overlay, and refreshes the statistics panel. Most option handlers make a
 * transform and pass it to UpdateAllDefinitions. The shared Updating flag makes these handlers
 * return early while the form writes control values itself. Names and the name combo box are kept
 * in step: entry 0 selects every instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using DevExpress.XtraVerticalGrid.Rows;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios;
using Valrefen.Revit;
using Valrefen.UI;

namespace ElumTools
{

    public partial class ProjectedCalcPointsForm : ValrefenForm
    {


        /// <summary>
        /// The scene is rebuilt on every call. A new Renderer replaces the viewer's renderer, and
        /// the old overlays are cleared so labels do not pile up. The method returns early if the
        /// viewer is not ready or nothing is selected. Any exception is logged, and the finally
        /// block resets the cursor on every path, early returns included.
        /// </summary>
        private void UpdateViewer()
        {
            try
            {
                if (!ViewerInitialized) return;
                if (SelectedInstances.IsNullOrEmptyValrefen()) return;

                Cursor = Cursors.WaitCursor;
                Renderer r;
                r = new Renderer(Name);
                Viewer1.ViewRenderer.ClearOverlays();

                // When the viewer is disabled, an empty renderer is set and the viewer is hidden.
                // The refresh button is then the only visible way back to a drawn preview.
                if (ViewerDisabled)
                {
                    btnRefreshViewer.Visible = true;
                    Viewer1.ViewRenderer.Renderer = r;
                    Viewer1.Visible = false;
                }
                else
                {
                    Viewer1.Visible = true;
                    btnRefreshViewer.Visible = false;

                    // Every selected instance draws into the same renderer r, so with "All"
                    // selected the scene builds up across instances. The renderer is reassigned
                    // and the canvas repainted once per instance.
                    foreach (CalcPointsDefinitionInstance i2 in SelectedInstances)
                    {
                        if (i2.CalcPointsDefinition == null) continue;
                        // Each instance gets its own display style and points renderer. Output is
                        // capped at MaximumCalcPointsToDraw per series and limited to ViewMetric
                        // and to one layer named after ViewMode.
                        var displaySettings = new CalcPointsDisplayStyle();
                        var calcPointsRenderer = new CalcPointsAndContoursRenderer(r, displaySettings);
                        calcPointsRenderer.MaximumCalcPointsToDisplayPerSeries = MaximumCalcPointsToDraw;
                        calcPointsRenderer.Metrics = ViewMetric;
                        calcPointsRenderer.Layers = [.. new string[] { ViewMode.ToString() }];
                        ResultGroup? res = i2.CalcPointsResults;

                        // Draw gets only the results for ViewMetric, converted to
                        // IlluminanceUnits. If the instance has no results, the null-conditional
                        // gives null, and that null goes into the ResultGroup constructor.
                        IEnumerable<SeriesResult>? resultsInDisplayUnits;
                        resultsInDisplayUnits = i2.CalcPointsResults?.Results
                            .Where(x => x.Metric == ViewMetric)
                            .Select(r => r.ConvertToDisplayUnits(IlluminanceUnits));

                        res = new ResultGroup(resultsInDisplayUnits);
                        if (i2.CalcPointsSeries!=null) calcPointsRenderer.Draw(i2.CalcPointsSimpleDefinition, i2.CalcPointsSeries, res, true);

                        // Outlines come only from boundary elements that have at least one
                        // definition with a series. Their low-resolution surfaces are drawn as red
                        // lines on the "CalcPointsGeometryAreaBoundaries" layer.
                        List<SurfaceGeometry3> surfaceGeometries = i2.AssociatedBoundaryElements
                            .Where(b => b.CalcPointsDefinitions.Any(d => d.CalcPointsSeries != null))
                            .Select((e) => e.Element.LowResolutionSurfaces).ToList() ?? [];
                        r.AddLines(surfaceGeometries, "CalcPointsGeometryAreaBoundaries", new LineStyle(new Color4(0.75, 0, 0, 1), 1.0));

                        // Grey context geometry starts with the solid geometry of every boundary
                        // element. The host element, the cached viewer elements and the target
                        // elements are added after it.
                        IEnumerable<SurfaceGeometry3> additionalGeometry = i2.AssociatedBoundaryElements.Select((e) => e.SolidGeometry);
                        Element? element = i2.HostInfo?.HostElement;
                        if (element != null)
                        {
                            // The transform is null when the host is not in a linked model. It is
                            // passed on as is, so a host in a linked model is placed using that
                            // link instance's transform.
                            Transform? transform2 = i2.HostInfo?.HostLinkInstance?.GetTransform();
                            SurfaceGeometry3 geom = GeometryParser.CreateSurfacesFromElement(element, transform2, false, false, true);
                            additionalGeometry = additionalGeometry.Concat(new SurfaceGeometry3[] { geom });
                        }

                        // The cached elements and the target elements are merged and de-duplicated
                        // by UniqueLinkId, so an element in both lists is drawn once. DistinctBy
                        // keeps the first match, which is the cached copy.
                        IEnumerable<ElementInfo>? newElements = i2.ViewerElementCache
                            .EmptyIfNullValrefen()
                            .Concat(TargetElements)
                            .DistinctBy((e) => e.UniqueLinkId);
                        foreach (ElementInfo item in newElements.EmptyIfNullValrefen())
                            additionalGeometry = additionalGeometry.Concat(new SurfaceGeometry3[] { item.LowResolutionSurfaces });

                        r.AddLines(additionalGeometry, "AdditionalViewGeometry", new LineStyle(new Color4(0.5, 0.5, 0.5, 1)));

                        Viewer1.ViewRenderer.Renderer = r;


                        // The placeholder text shows if the instance has no series. It also shows
                        // if the series has no points and there is no context geometry and no host
                        // element. Example: a series with 0 points and a host element present gets
                        // the metric label, not the placeholder. The ToList call runs the whole
                        // lazy geometry chain just for this check.
                        if (i2.CalcPointsSeries==null || (i2.CalcPointsSeries.CalcPointsCount<=0 && additionalGeometry.ToList().IsNullOrEmptyValrefen() && element==null))
                        {
                            TextCell textCell = new TextCell("Preview Unavailable", Transform3.Identity, AlignVertical.Middle, AlignHorizontal.Center);
                            Overlay overlay = new Overlay(new Renderer("Preview Unavailable Overlay"));
                            overlay.Renderer.AddText(textCell, "Preview Unavailable", new TextStyle(new FontSettings("Arial", 1), new Color4(0.75, 0.75, 0.75, 1)));
                            overlay.ScaleFactor = 0.5;
                            Viewer1.ViewRenderer.AddOverlay(overlay);
                        }
                        else
                        {
                            ShowMetricLabel();
                        }

                        Viewer1.RepaintCanvas();
                    }
                }

                UpdateStatistics();
            }
            catch (Exception ex)
            {
                ex.Log("Could not draw calc points.");
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Builds the text "&lt;metric name&gt; [&lt;unit abbreviation&gt;]" and adds it as an
        /// overlay centred at the top of the view. Resource localisation is switched off only for
        /// the metric and unit lookups, then switched back on.
        /// </summary>
        public void ShowMetricLabel()
        {
            EnumResourceConverterModule.LocalizeResources = false;
            string coreMetricName = ViewMetric.ToResourceString();
            string viewMetric = $"{coreMetricName} [{ViewMetric.DisplayUnits(IlluminanceUnits).Abbreviation()}]";
            EnumResourceConverterModule.LocalizeResources = true;

            var renderer = new Renderer("Calc Points Metric Label");
            // Black or white is chosen, whichever contrasts with the viewer background, so the
            // label stays readable on any background.
            var color = Viewer1.ViewRenderer.DisplaySettings.BackgroundColor.ContrastColorBlackOrWhite();
            var textCellStyle = "Calc Points Metric Label";
            // Worked sizes: the base size is 1/25 = 0.04 and the font is 0.75 of that, 0.03. The
            // spacing is 0.04 × 1.2 = 0.048, so the text sits at y = 0.048 + 0.03 = 0.078.
            var fontSize = 1d / 25d;
            var style = new TextStyle(new FontSettings("Arial", (float)(fontSize * 0.75)), color);
            renderer.AddTextStyle(textCellStyle, style);

            double dist = fontSize * 1.2;
            var pos1 = new Vector3(0, dist + style.Font.Size * 1, 0);
            renderer.AddText(new TextCell(viewMetric, textCellStyle, Transform3.CreateTranslation(pos1), Vector2.Zero, Vector2.Zero, AlignVertical.Top, AlignHorizontal.Center));

            var overlay = new Overlay(renderer);
            overlay.AnchorHorizontal = AlignHorizontal.Center;
            overlay.AnchorVertical = AlignVertical.Top;
            overlay.ViewableHeight = 50;
            overlay.ViewableMargin = 10;
            overlay.ScaleFactor = 0.75;

            Viewer1.ViewRenderer.AddOverlay(overlay);

        }

        /// <summary>
        /// Fills the status fields and the statistics grid from the single instance that
        /// SingleOrDefaultIfMultiple returns. When it returns null, every field and the grid are
        /// cleared.
        /// </summary>
        private void UpdateStatistics()
        {
            CalcPointsDefinitionInstance? i = SelectedInstances.SingleOrDefaultIfMultiple();
            if (i == null)
            {
                txtStatus.Text = null;
                txtDaylightingSite.Text = null;
                txtDaylightingCondition.Text = null;
                prpStatistics.SelectedObject = null;
            }
            else
            {
                // The status reads "Calculated" or "Not Calculated" (localised), followed by the
                // updated value for the current ViewMode and ViewMetric.
                txtStatus.Text = $"{(i.get_Calculated(ViewMode, ViewMetric) ? "Calculated".Localize() : "Not Calculated".Localize())} {i.get_Updated(ViewMode, ViewMetric)}";
                txtDaylightingSite.Text = i.DaylightingSite;
                txtDaylightingCondition.Text = i.DaylightingCondition;

                Statistics? statistics = i.Statistics(ViewMode, ViewMetric, ViewMetric.ValueUnits(), ViewMetric.DisplayUnits(IlluminanceUnits));
                if (statistics != null)
                {
                    var wrapper = new StatisticsWrapper(statistics);
                    // The range bounds are converted from Revit database units to display units
                    // here. The statistics themselves were asked for with ValueUnits converted to
                    // the same display units.
                    wrapper.RangeMaximum = wrapper.RangeMaximum.ConvertUnits(ViewMetric.RevitDatabaseUnits(), ViewMetric.DisplayUnits(IlluminanceUnits));
                    wrapper.RangeMinimum = wrapper.RangeMinimum.ConvertUnits(ViewMetric.RevitDatabaseUnits(), ViewMetric.DisplayUnits(IlluminanceUnits));
                    prpStatistics.SelectedObject = wrapper;
                }
                else
                {
                    prpStatistics.SelectedObject = null;
                }

                // Each grid row's field name is matched, ignoring case, to a public instance
                // property of StatisticsSettings, and that property's value shows or hides the
                // row. A matched property must be a bool or the cast throws. Rows with no match
                // keep their current visibility.
                foreach (BaseRow row in prpStatistics.Rows)
                {
                    var prop = StatisticsSettings.GetType().GetProperty(row.Properties.FieldName, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.IgnoreCase);
                    if (prop != null)
                    {
                        row.Visible = (bool)prop.GetValue(StatisticsSettings);
                    }
                }
            }

            // Column widths are refitted only when DPI scaling is not 1.
            if (DpiFactor != 1)
            {
                prpStatistics.BestFit();
            }
        }

        /// <summary>
        /// Ignored while the form writes controls after it has been initialised. Index 0 selects
        /// every instance, and index k selects Instances[k - 1]; for example, index 2 selects
        /// Instances[1]. Updating is set around the write to txtName so the name handlers do not
        /// treat it as a user edit.
        /// </summary>
        private void cbxName_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (Initialized && Updating) return;

            SelectedIndex = cbxName.SelectedIndex;

            if (SelectedIndex==0)
            {
                SelectedInstances = Instances;
            }
            else
            {
                SelectedInstances = [ Instances[SelectedIndex - 1] ];
            }

            Updating = true;
            txtName.Text = Names[SelectedIndex];
            txtName.Focus();
            Updating = false;

            UpdateForm();
        }

        /// <summary>
        /// Leaving the name box commits any typed name before focus moves on.
        /// </summary>
        private void txtName_Leave(object sender, EventArgs e)
        {
            UpdateNamesAndDefinitions();
        }

        /// <summary>
        /// Up and Down commit the name first, then move the combo selection within 0 to Items.Count
        /// - 1; Up at index 0 stays at 0. Changing SelectedIndex raises
        /// cbxName_SelectedIndexChanged, which reloads the form for the new selection.
        /// </summary>
        private void txtName_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Up:
                    UpdateNamesAndDefinitions();
                    cbxName.SelectedIndex = Math.Max(SelectedIndex - 1, 0);
                    e.Handled = true;
                    break;
                case Keys.Down:
                    UpdateNamesAndDefinitions();
                    cbxName.SelectedIndex = Math.Min(SelectedIndex + 1, cbxName.Items.Count - 1);
                    e.Handled = true;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// If the text was edited, a rename to that text goes to UpdateAllDefinitions while
        /// UpdateViewerOnly is true, and then names are refreshed without rewriting the "All"
        /// entry. Otherwise every name is refreshed from the definitions.
        /// </summary>
        private void UpdateNamesAndDefinitions()
        {
            if (Updating) return;

            if (txtName.Modified)
            {
                UpdateViewerOnly = true;
                var name = txtName.Text;
                UpdateAllDefinitions((d) => (ProjectedDefinition)d.WithName(name));
                UpdateNames(updateAll: false);
                UpdateViewerOnly = false;
            }
            else
            {
                UpdateNames(updateAll: true);
            }
        }

        /// <summary>
        /// With several instances, entry 0 is "All (n)" and entry i mirrors Instances[i - 1]. For 3
        /// instances: "All (3)", then the three definition names. With a single instance, entry i
        /// mirrors Instances[i]. When updateAll is false, entry 0 is left alone for multiple
        /// instances.
        /// </summary>
        private void UpdateNames(bool updateAll)
        {
            Updating = true;
            for (int i = 0; i <= Names.Count - 1; i++)
            {
                if (Instances.Count == 1)
                {
                    Names[i] = Instances[i].CalcPointsDefinition?.Name;
                }
                else if (i == 0)
                {
                    if (updateAll)
                    {
                        Names[i] = $"All ({Instances.Count})";
                    }
                }
                else
                {
                    Names[i] = Instances[i - 1].CalcPointsDefinition?.Name;
                }
            }

            Updating = false;
        }

        /// <summary>
        /// One value sets both axes of the region point spacing and the line point spacing.
        /// Example: 0.5 gives region spacing (0.5, 0.5) and line spacing 0.5.
        /// </summary>
        private void txtPointsSpacing_ValueChanged(object sender, EventArgs e)
        {
            if (Updating) return;

            var spacing = txtPointsSpacing.Value;
            UpdateAllDefinitions(
                (d) =>
                {
                    var rOptions = d.SimpleDefinition.Options.RegionOptions.WithPointSpacing(new Vector2(spacing, spacing));
                    var lOptions = d.SimpleDefinition.Options.LineOptions.WithPointSpacing(spacing);
                    var sOptions = d.SimpleDefinition.Options.WithRegionOptions(rOptions).WithLineOptions(lOptions);
                    d = d.WithSimpleDefinition(d.SimpleDefinition.WithOptions(sOptions));
                    return d;
                });
        }

        /// <summary>
        /// A tooltip is shown when any selected instance has line or point geometry, because only
        /// the region options change below. Only the Z part of the region points offset is
        /// replaced; the X and Y parts are kept.
        /// </summary>
        private void txtWorkplaneOffset_ValueChanged(object sender, EventArgs e)
        {
            if (Updating) return;

            if (SelectedInstances.Any((i) => i.CalcPointsSimpleDefinition.Geometry.Lines.Count() > 0 || i.CalcPointsSimpleDefinition.Geometry.PointPositions.Count() > 0))
            {
                Tooltips.AppliesToAreaBasedPointsOnly();
            }

            var offsetZ = txtWorkplaneOffset.Value;
            UpdateAllDefinitions(
                (d) =>
                {
                    var offset = d.SimpleDefinition.Options.RegionOptions.PointsOffset.WithZ(offsetZ);
                    var options = d.SimpleDefinition.Options.RegionOptions.WithPointsOffset(offset);
                    var simpleOptions = d.SimpleDefinition.Options.WithRegionOptions(options);
                    d = d.WithSimpleDefinition(d.SimpleDefinition.WithOptions(simpleOptions));
                    return d;
                });
        }

        /// <summary>
        /// The editor's checked and unchecked metric sets are merged into each definition's current
        /// metrics by Definition.SetMetrics. Unlike most handlers, this one does not check
        /// Updating.
        /// </summary>
        private void CalcPointsMetricEditor1_MetricsChanged(object? sender, EventArgs e)
        {
            var c = CalcPointsMetricEditor1.CheckedMetrics;
            var u = CalcPointsMetricEditor1.UncheckedMetrics;
            UpdateAllDefinitions((d) => d.WithSimpleDefinition(d.SimpleDefinition.WithMetrics(Valrefen.Core.CalcPoints.Definition.SetMetrics(d.SimpleDefinition.Metrics, c, u))));
        }

        private void CalcPointsMetricEditor1_ViewMetricChanged(object? sender, EventArgs e)
        {
            OnViewMetricChanged();
        }

        /// <summary>
        /// ViewMetric follows the metric chosen in the editor in both the composite and the
        /// non-composite display case.
        /// </summary>
        private void OnViewMetricChanged()
        {
            if (ViewLightComponent == HR_DisplayComponent.Composite)
            {
                switch (CalcPointsMetricEditor1.ViewMetric)
                {
                    case Metric.Illuminance:
                        ViewMetric = Metric.Illuminance;
                        break;
                    default:
                        ViewMetric = CalcPointsMetricEditor1.ViewMetric;
                        break;
                }
            }
            else
            {
                ViewMetric = CalcPointsMetricEditor1.ViewMetric;
            }
        }

        /// <summary>
        /// Only a definite Checked or Unchecked state writes the parameter, stored as the text
        /// "True" or "False". An indeterminate state leaves every definition unchanged.
        /// </summary>
        private void CalcPointsMetricEditor1_DaylightExteriorOptionChanged(object? sender, EventArgs e)
        {
            if (Updating) return;

            switch (CalcPointsMetricEditor1.DaylightExteriorCheckState)
            {
                case CheckState.Checked:
                case CheckState.Unchecked:
                    string c = (CalcPointsMetricEditor1.DaylightExteriorCheckState == CheckState.Checked).ToString();
                    UpdateAllDefinitions((d) => d.WithCalculationParameters(d.CalculationParameters.SetItem(CalculationParameter.DaylightExterior, c)), true);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The editor supplies one region options entry per definition, matched by index i. This
        /// assumes Options is in the same order as the definitions UpdateAllDefinitions walks.
        /// </summary>
        private void CalcPointsRegionOptionsEditor1_OptionsChanged(object sender, EventArgs e)
        {
            if (Updating) return;

            var options = CalcPointsRegionOptionsEditor1.Options;
            UpdateAllDefinitions((d, i) => d.WithSimpleDefinition(d.SimpleDefinition.WithOptions(d.SimpleDefinition.Options.WithRegionOptions(options[i]))));
        }

        /// <summary>
        /// When the region editor changes height, the accordion container is resized and redrawn so
        /// the content below is not clipped.
        /// </summary>
        private void CalcPointsRegionOptionsEditor1_SizeChanged(object? sender, EventArgs e)
        {
            ResizeAccordionContentContainer(ContentOptions);
            AccordionMain.Refresh();
        }

        /// <summary>
        /// Each checked mode flag becomes one layer name. For example, Default and Emergency
        /// checked give the layers "Default" and "Emergency".
        /// </summary>
        private void chkGeneralUseMode_CheckedChanged(object sender, EventArgs e)
        {
            if (Updating) return;

            CalculationMode mode = GetModes();
            IEnumerable<string> layers = mode.GetEnumFlags().Select((mode) => mode.ToString());
            UpdateAllDefinitions((d) => d.WithSimpleDefinition(d.SimpleDefinition.WithLayers(layers)));
        }

        /// <summary>
        /// Starts from an empty flag set, so every unchecked box leaves its flag cleared instead of
        /// keeping an earlier value.
        /// </summary>
        private CalculationMode GetModes()
        {

            CalculationMode mode = 0;
            mode = mode.SetEnumFlag(CalculationMode.Default, chkDefaultMode.Checked);
            mode = mode.SetEnumFlag(CalculationMode.Emergency, chkEmergencyMode.Checked);
            mode = mode.SetEnumFlag(CalculationMode.Daylighting, chkDaylightingMode.Checked);
            mode = mode.SetEnumFlag(CalculationMode.Horticulture, chkHorticultureMode.Checked);
            return mode;
        }

        /// <summary>
        /// CheckedChanged fires on both check and uncheck, and this handler and the three after it
        /// set their mode either way.
        /// </summary>
        private void chkViewGeneralUseMode_CheckedChanged(object sender, EventArgs e)
        {
            ViewMode = CalculationMode.Default;
        }

        private void chkViewEmergencyMode_CheckedChanged(object sender, EventArgs e)
        {
            ViewMode = CalculationMode.Emergency;
        }

        private void chkViewDaylightingMode_CheckedChanged(object sender, EventArgs e)
        {
            ViewMode = CalculationMode.Daylighting;
        }

        private void chkViewPPFDMode_CheckChanged(object? sender, EventArgs e)
        {
            ViewMode = CalculationMode.Horticulture;
        }

        /// <summary>
        /// Footprint and target selection both use the boundary elements of the first selected
        /// instance. First throws if nothing is selected.
        /// </summary>
        private void btnSelectFootprints_Click(object sender, EventArgs e)
        {
            SelectedBoundaryElements = SelectedInstances.First().AssociatedBoundaryElements;
            HideDialogForSelection(CalcPointsForm.SelectionMode.Footprints);
        }

        /// <summary>
        /// The Revit command is posted, not run here. Before it runs, 2 is stored in
        /// FormWaitingForRegion and Instances is cached on the static ElumToolsApplication state.
        /// </summary>
        private void btnDrawFootPrint_Click(object sender, EventArgs e)
        {
            RevitCommandId commandId = RevitCommandId.LookupPostableCommandId(PostableCommand.DrawEnclosureFoundationByUnits);
            UIApp.PostCommand(commandId);
            ElumToolsApplication.FormWaitingForRegion = 2;
            ElumToolsApplication.CachedCalcPointInstances = Instances;
        }

        private void btnSelectTargets_Click(object sender, EventArgs e)
        {
            SelectedBoundaryElements = SelectedInstances.First().AssociatedBoundaryElements;
            HideDialogForSelection(CalcPointsForm.SelectionMode.Targets);
        }

        /// <summary>
        /// The dialog opens with the current target category ids. On OK, targets become the
        /// categories marked IsTarget and are removed from the exclude and mask lists, so a
        /// category is never in two lists. Cancel leaves everything unchanged.
        /// </summary>
        private void btnTargetCategoryForms_Click(object sender, EventArgs e)
        {
            using var f = new CategorySelectionForm("Select Target Categories", Doc.Document, TargetCategories.EmptyIfNullValrefen().Select(x => x.Id).ToHashSet(), false);
            {
                f.ShowDialog();

                if (f.DialogResult == DialogResult.OK)
                {
                    TargetCategories = f.CategoryElements.Where((x) => x.IsTarget).Select((x) => x.Category);

                    var ids = TargetCategories.Select((x) => x.Id);
                    ExcludeCategories = ExcludeCategories.Where((x) => !ids.Contains(x.Id));
                    MaskCategories = MaskCategories.Where((x) => !ids.Contains(x.Id));
                    HandleAccordionGeometryChanges(true);
                }
            }
        }

        /// <summary>
        /// Works like the target button with the roles swapped: on OK the new exclude categories
        /// are removed from the target and mask lists. The filters are lazy, so they are evaluated
        /// when the lists are read.
        /// </summary>
        private void btnExcludeCategoryForms_Click(object sender, EventArgs e)
        {
            using var f = new CategorySelectionForm("Select Exclude Categories", Doc.Document, ExcludeCategories.EmptyIfNullValrefen().Select(x => x.Id).ToHashSet(), false);
            {
                f.ShowDialog();

                if (f.DialogResult == DialogResult.OK)
                {
                    ExcludeCategories = f.CategoryElements.Where((x) => x.IsTarget).Select((x) => x.Category);

                    var ids = ExcludeCategories.Select((x) => x.Id);
                    TargetCategories = TargetCategories.Where((x) => !ids.Contains(x.Id));
                    MaskCategories = MaskCategories.Where((x) => !ids.Contains(x.Id));
                    HandleAccordionGeometryChanges(true);
                }
            }
        }
    }
}
