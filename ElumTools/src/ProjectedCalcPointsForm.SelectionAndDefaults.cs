/*
 * Handles the selection, defaults and option events of the projected calc-points form. Most option
 * handlers return early while Updating is set. Otherwise they pass an immutable With… transform to
 * UpdateAllDefinitions, which applies it to the definition of every selected instance. Handlers
 * that need a pick in the Revit model record the requested SelectionMode and hide the form with
 * DialogResult.Retry. Defaults are written and reset through a settings provider built from
 * DefaultCalcPointSettings.
 */
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Serialization;
using Valrefen.Revit;
using Valrefen.UI;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using static Valrefen.Core.CalcPoints.MetricExtensions;
using static Valrefen.Revit.CalcPointsForm;
using SelectionMode = Valrefen.Revit.CalcPointsForm.SelectionMode;

namespace ElumTools
{
    public partial class ProjectedCalcPointsForm : Valrefen.UI.ValrefenForm
    {
        /// <summary>
        /// Filled from the first selected instance just before an exclude or mask pick is
        /// requested.
        /// </summary>
        public IEnumerable<BoundaryElement> SelectedBoundaryElements { get; set; }

        public IEnumerable<ElementInfo> TargetElements { get; set; }

        public IEnumerable<Category> TargetCategories { get; set; }

        public IEnumerable<ElementInfo> ExcludeElements { get; set; }

        public IEnumerable<Category> ExcludeCategories { get; set; }

        public IEnumerable<ElementInfo> MaskElements { get; set; }

        public IEnumerable<Category> MaskCategories { get; set; }

        public Vector3 SelectedMeterAimingParameter { get; set; }

        public Vector3 SelectedBoundaryOrigin { get; set; }

        /// <summary>
        /// Records which pick was requested when the form hides with Retry; OK sets it to None.
        /// </summary>
        public SelectionMode SelectMode { get; set; }

        private void btnMaskCategoryForms_Click(object sender, EventArgs e)
        {
            // Categories already in MaskCategories are passed in as pre-selected ids; a null
            // MaskCategories gives an empty set.
            using var dialog = new CategorySelectionForm("Select Mask Categories", Doc.Document, MaskCategories.EmptyIfNullValrefen().Select(x => x.Id).ToHashSet(), true);

            dialog.ShowDialog();

            if (dialog.DialogResult == DialogResult.OK)
            {
                // Only entries the dialog flags IsTarget become mask categories.
                MaskCategories = dialog.CategoryElements.Where(x => x.IsTarget).Select(x => x.Category);
                var ids = MaskCategories.Select(x => x.Id);
                // Mask categories are removed from the target and exclude lists, so a category
                // chosen as a mask stops being a target or an exclusion.
                TargetCategories = TargetCategories.Where(x => !ids.Contains(x.Id));
                ExcludeCategories = ExcludeCategories.Where(x => !ids.Contains(x.Id));
                // Passes true here, whereas a tab change passes false.
                HandleAccordionGeometryChanges(true);
            }
        }

        private void btnSelectExcluded_Click(object sender, EventArgs e)
        {
            // Only the first selected instance supplies the boundary elements, even when several
            // are selected.
            SelectedBoundaryElements = SelectedInstances.First().AssociatedBoundaryElements;

            HideDialogForSelection(SelectionMode.ExcludeElement);
        }

        private void btnSelectMasking_Click(object sender, EventArgs e)
        {
            SelectedBoundaryElements = SelectedInstances.First().AssociatedBoundaryElements;

            HideDialogForSelection(SelectionMode.MaskingElement);
        }

        private void chkAllowMultipleIntersections_CheckedChanged(object sender, EventArgs e)
        {
            // Skips the update while controls are being filled in code, so filling the form does
            // not rewrite every definition.
            if (Updating)
                return;

            UpdateAllDefinitions((d, i) => d.WithOptions(d.Options.WithMultipleIntersectionsEnabled(chkMultipleIntersectionsEnabled.Checked)), false);
        }

        /// <summary>
        /// The ref point is not written here; the handler only records Origin as the pick and hides
        /// the form.
        /// </summary>
        private void CalcPointsRegionOptionsEditor1_SelectOrigin(ref Vector3 point)
        {
            HideDialogForSelection(SelectionMode.Origin);
        }

        private void CalcPointsRegionOptionsEditor1_SelectMeterAimingDirection(ref Vector3 direction)
        {
            HideDialogForSelection(SelectionMode.MeterAimingDirection);
        }

        private void CalcPointsRegionOptionsEditor1_SelectMeterAimingPoint(ref Vector3 aimingPoint)
        {
            HideDialogForSelection(SelectionMode.MeterAimingPoint);
        }

        private void btnSaveDefaults_Click(object sender, EventArgs e)
        {
            var provider = GetSettingsProvider();
            // The saved defaults come from the first selected instance only. Other selected
            // instances are ignored.
            var options = SelectedInstances.First().CalcPointsSimpleDefinition.Options;
            var definition = SelectedInstances.First().CalcPointsSimpleDefinition.WithOptions(options);
            provider.Save(definition, Mode.JsonDotNetJson);

            Valrefen.UI.BasicHint.Show("Defaults saved".LocalizeOrDefault());
        }

        private void btnResetDefaults_Click(object sender, EventArgs e)
        {
            var provider = GetSettingsProvider();
            // The factory definition is computed before the stored defaults are overwritten with
            // null.
            var factoryDefaultDefinition = GetDefaultSimpleDefinition();

            provider.Save(null, Mode.Automatic);

            // Layers, metrics and options are replaced with the factory values on every
            // definition. All other parts of each definition are kept.
            UpdateAllDefinitions(d =>
            {
                return d.WithSimpleDefinition(d.SimpleDefinition.WithLayers(factoryDefaultDefinition.Layers)
                    .WithMetrics(factoryDefaultDefinition.Metrics)
                    .WithOptions(factoryDefaultDefinition.Options));
            });

            Valrefen.UI.BasicHint.Show("Defaults reset".LocalizeOrDefault());
        }

        /// <summary>
        /// Chooses the factory settings type from the boundary elements of all selected instances.
        /// If every element is a stair, PipeCalcPoints is used. Otherwise, if every element is
        /// linked, LinkedCalcpoints is used. Any other mix gives ProjectedCalcPoints.
        /// </summary>
        private SimpleDefinition GetDefaultSimpleDefinition()
        {
            var categories = TargetElements.Select(x => x.Element.Category);

            // All() returns true on an empty sequence, so with no boundary elements the stairs
            // branch is taken.
            if (SelectedInstances.SelectMany(x => x.AssociatedBoundaryElements).All(e => e.Element.Element.Category.BuiltInCategory == BuiltInCategory.OST_Stairs))
                return CalcPointsForm.GetDefaultSimpleDefinition(Doc.ActiveView.GetCalcPointsMetric(), ElumToolsSettingsType.PipeCalcPoints);
            else if (SelectedInstances.SelectMany(x => x.AssociatedBoundaryElements).Select(b => b.Element.Element).All(e => e.IsLinked))
                return CalcPointsForm.GetDefaultSimpleDefinition(Doc.ActiveView.GetCalcPointsMetric(), ElumToolsSettingsType.LinkedCalcpoints);
            else
                return CalcPointsForm.GetDefaultSimpleDefinition(Doc.ActiveView.GetCalcPointsMetric(), ElumToolsSettingsType.ProjectedCalcPoints);
        }

        private ValrefenSettingsProvider<SimpleDefinition> GetSettingsProvider()
        {
            var info = ApplicationData.GetSettingsProviderInfo(DefaultCalcPointSettings);
            var provider = new ValrefenSettingsProvider<SimpleDefinition>(info);
            return provider;
        }

        /// <summary>
        /// Retry rather than OK marks a hide for picking. SelectMode must be set before the form
        /// hides, because it is the only record of which pick was asked for.
        /// </summary>
        private void HideDialogForSelection(SelectionMode mode)
        {
            SelectMode = mode;
            DialogResult = DialogResult.Retry;
            Hide();
        }

        private void AccordionMain_ContextButtonClick(object sender, DevExpress.Utils.ContextItemClickEventArgs e)
        {
            if (e.Item.Name == "btnContextResetCalcPoints")
            {
                // The identity transform together with forceUpdate recomputes the points without
                // changing any definition.
                UpdateAllDefinitions(d => d, forceUpdate: true);
            }
        }

        private void AccordionMain_ContextButtonCustomize(object sender, DevExpress.XtraBars.Navigation.AccordionControlContextButtonCustomizeEventArgs e)
        {
            // The handler may run before the form is set up; returning early avoids reading
            // instances that are not ready.
            if (!Initialized)
                return;

            if (e.ContextItem.Name == "btnContextResetCalcPoints")
            {
                // The reset button is shown only when at least one instance has a non-empty result
                // set.
                var visible = SelectedInstances.Any(i => i.CalcPointsResults != null && i.CalcPointsResults.Results.Count() > 0);
                e.ContextItem.Visibility = visible ? DevExpress.Utils.ContextItemVisibility.Visible : DevExpress.Utils.ContextItemVisibility.Hidden;
            }
        }

        private void prpStatistics_CellValueChanged(object sender, EventArgs e)
        {
            var instance = SelectedInstances.SingleOrDefaultIfMultiple();

            // Works on a new wrapper around the grid's statistics. The range limits are converted
            // from display illuminance units to database units before they are applied to the
            // instance.
            var statistics = new Valrefen.Core.StatisticsWrapper(((Valrefen.Core.StatisticsWrapper)prpStatistics.SelectedObject).Statistics);
            statistics.RangeMaximum = ValrefenUnitConversion.ConvertUnits(statistics.RangeMaximum, ViewMetric.DisplayUnits(IlluminanceUnits), ViewMetric.RevitDatabaseUnits());
            statistics.RangeMinimum = ValrefenUnitConversion.ConvertUnits(statistics.RangeMinimum, ViewMetric.DisplayUnits(IlluminanceUnits), ViewMetric.RevitDatabaseUnits());

            var options = statistics.Statistics.Options;

            instance.SetPointsInRangeParameters(ViewMode, ViewMetric, options);
        }

        private void tabControlTargetElements_SelectedIndexChanged(object sender, EventArgs e)
        {
            HandleAccordionGeometryChanges(false);
        }

        private void chkMaximumProjectionDistance_CheckedChanged(object sender, EventArgs e)
        {
            if (Updating)
                return;

            UpdateAllDefinitions((d, i) => d.WithOptions(d.Options.WithApplyMaximumProjectionDistance(chkMaximumProjectionDistance.Checked)), false);
        }

        private void txtMaximumProjectionDistance_ValueChanged(object sender, EventArgs e)
        {
            if (Updating)
                return;

            // The projection distance from the editor is written into the options of every
            // definition.
            UpdateAllDefinitions((d, i) => d.WithOptions(d.Options.WithMaximumProjectionDistance(txtMaximumProjectionDistance.Value)), false);
        }

        private void btnRefreshViewer_Click(object sender, EventArgs e)
        {
            if (Updating)
                return;

            // The viewer is re-enabled before the forced update so the refresh actually redraws.
            ViewerDisabled = false;

            UpdateAllDefinitions(d => d, forceUpdate: true);
        }

        private bool ValidateSpacing()
        {
            // A positive return value is taken as the spacing every definition must use; zero or
            // less means nothing is changed.
            var spacing = CalcPointsSpacingValidator.ValidateSpacing(SelectedInstances.Select(x => x.CalcPointsSimpleDefinition), LengthUnits);

            if (spacing > 0)
            {
                // Set spacing to minimum         
                    UpdateAllDefinitions(d =>
                    {
                        // The same value is used for both axes of the region spacing and for line
                        // spacing. For example, a value of 0.5 gives a region spacing of (0.5,
                        // 0.5) and a line spacing of 0.5.
                        var regionOptions = d.SimpleDefinition.Options.RegionOptions.WithPointSpacing(new Valrefen.Core.Vector2(spacing, spacing));
                        var lineOptions = d.SimpleDefinition.Options.LineOptions.WithPointSpacing(spacing);
                        var options = d.SimpleDefinition.Options.WithRegionOptions(regionOptions).WithLineOptions(lineOptions);
                        d = d.WithSimpleDefinition(d.SimpleDefinition.WithOptions(options));
                        return d;
                    });
                    // True only on the path that rewrote spacing; btnOK_Click proceeds only on
                    // this result.
                    return true;
            }

            return false;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ViewerDisabled = false;

            // When validation returns false, neither SelectMode nor DialogResult is set, so the
            // form stays as it is.
            if (ValidateSpacing())
            {
                SelectMode = SelectionMode.None;
                DialogResult = DialogResult.Retry;
            }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // components is disposed only on an explicit dispose. base.Dispose runs in the
                // finally block even if that call throws.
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
    }
}
