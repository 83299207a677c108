/*
 * Keeps the layout assistant form in step with an immutable LuminaireLayoutAssistant value held in
 * Assistant. Control handlers build a changed criteria or layout value with the With methods, swap
 * in a new Assistant, and then call UpdateForm. UpdateForm copies the assistant's state back into
 * the controls and redraws the layout viewer through DrawLuminaireLayout. The shared Updating flag
 * is what stops these two directions from feeding each other. While the form writes control
 * values, any ValueChanged or CheckedChanged handlers that fire return early instead of rebuilding
 * the assistant.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Valrefen.Core;
using Valrefen.Graphics;
using Valrefen.Graphics.OpenGL;
using Valrefen.Helios;
using Valrefen.UI;
using Valrefen.WeatherData;
using Microsoft.VisualBasic;
using static Valrefen.Graphics.MiscellaneousExtensions;

namespace Valrefen.HeliosViewer
{
    public partial class HeliosLayoutAssistantForm : ValrefenForm
    {
        /// <summary>
        /// Builds a new Renderer from scratch and hands it to LayoutViewer. Layers are added in
        /// order: boundary, modified boundary, mask, then the optional grid, and after those the
        /// result items, arrows and label. A null layout returns before the viewer is touched, so
        /// the previous drawing stays on screen. A null result draws only the region geometry.
        /// </summary>
        private void DrawLuminaireLayout(RegionLayout layout, RegionLayoutResult result)
        {
            if (layout is null)
            {
                return;
            }
            var renderer = new Renderer("Luminaire Layout");
            renderer.AddSurfaces(layout.Boundary, "Boundary", new SurfaceStyle(new Color4(0.85d, 0.85d, 0.85d, 1d), 3d));
            renderer.AddSurfaces(layout.ModifiedBoundary, "ModifiedBoundary", new SurfaceStyle(new Color4(0d, 0d, 0d, 0.15d), 2d));
            renderer.AddSurfaces(layout.Mask, "Mask", new SurfaceStyle(new Color4(0d, 0d, 0d, 0.75d), 1d));
            if (layout.RectangularLayout.ApplyGrid)
            {
                renderer.AddLines(layout.Grid, "Grid", new LineStyle(new Color4(0d, 0d, 0d, 0.25d)));
            }
            if (result is not null)
            {
                // Marks the item origin with a small circle of radius 0.125 at z = 0.
                renderer.AddLines(Polygon3.CreateCircle(result.ItemOrigin.ToVector3(0d), 0.125d), "ItemOrigin", new LineStyle());
                var validCells = result.ValidItems.Select(x => x.Geometry);
                var invalidCells = result.InvalidItems.Select(x => x.Geometry);
                renderer.AddSurfaces(validCells, "validItemsGeometry", new SurfaceStyle(System.Drawing.Color.DarkGreen.ToColor4(0.5d), System.Drawing.Color.Black.ToColor4()));
                renderer.AddSurfaces(invalidCells, "invalidItemsGeometry", new SurfaceStyle(System.Drawing.Color.DarkRed.ToColor4(0.1d), System.Drawing.Color.Black.ToColor4()));

                // Luminaire position
                double radius = Math.Min(layout.ItemShape.BoundingBox.Extents.X, layout.ItemShape.BoundingBox.Extents.Y);
                var valid = new List<Surface3>();
                var invalid = new List<Surface3>();
                foreach (var item in result.Items)
                {
                    var pointA = item.Position - new Vector3(radius / 4d, 0d, 0d);
                    var pointB = item.Position + new Vector3(radius / 4d, 0d, 0d);
                    // The arrow is built pointing along +X and then rotated about the Z axis
                    // through the item's own position. Item.Rotation is converted to radians
                    // first, so a rotation of 90 turns the arrow to point along +Y without moving
                    // it.
                    var transform = Transform3.Identity;
                    transform = transform.Rotate(item.Position, Vector3.UnitZ, item.Rotation.ToRadians());
                    var arrow = new Surface3(Polygon3.CreateArrow(pointA, pointB)).Transform(transform);
                    if (item.IsValid)
                    {
                        valid.Add(arrow);
                    }
                    else
                    {
                        invalid.Add(arrow);
                    }
                }
                renderer.AddSurfaces(valid, "validArrows", new SurfaceStyle(System.Drawing.Color.DarkGreen.ToColor4(0.25d), System.Drawing.Color.Black.ToColor4()));
                renderer.AddSurfaces(invalid, "invalidArrows", new SurfaceStyle(System.Drawing.Color.DarkRed.ToColor4(0.25d), System.Drawing.Color.Black.ToColor4()));

                // Text
                int minRow = result.Items.Count() > 0 ? result.Items.Min(x => x.Row) : 0;
                int maxRow = result.Items.Count() > 0 ? result.Items.Max(x => x.Row) : 0;
                int minColumn = result.Items.Count() > 0 ? result.Items.Min(x => x.Column) : 0;
                int maxColumn = result.Items.Count() > 0 ? result.Items.Max(x => x.Column) : 0;
                // The label is anchored at the minimum corner of the boundary's bounding box.
                var textCell = new TextCell($"{result.ValidItems.Count}/{result.Items.Count()}  ({maxRow - minRow + 1}x{maxColumn - minColumn + 1})", Transform3.CreateTranslation(layout.Boundary.BoundingBox.Minimum));
                renderer.AddText(textCell, "TextStyle", new TextStyle(new FontSettings("Consolas", 1), new Color4(0d, 0d, 0d, 1d)));
            }
            LayoutViewer.ViewRenderer.Renderer = renderer;
            LayoutViewer.Refresh();
        }
        /// <summary>
        /// Keeps grpSpecify expanded: whenever its expand state changes, it is set back to
        /// expanded.
        /// </summary>
        private void AccordionControl1_Click(object sender, DevExpress.XtraBars.Navigation.ExpandStateChangedEventArgs e)
        {
            if (e.Element == grpSpecify)
            {
                grpSpecify.Expanded = true;
            }
        }
        /// <summary>
        /// Paints the progress bar as two triangles split along the anti-diagonal. The upper-left
        /// triangle is filled with a light gray, and the lower-right triangle is outlined in gray.
        /// The outline uses Width − 1 and Height − 1 so its edges stay inside the client area. For
        /// a 100x20 control, the fill is (0,0),(0,20),(100,0) and the outline is
        /// (99,19),(99,0),(0,19).
        /// </summary>
        private void ProgressBarControl_Paint(object sender, PaintEventArgs e)
        {
            var control = (ProgressBarControl)sender;
            var bgPath = new System.Drawing.Point[] { new System.Drawing.Point(0, 0), new System.Drawing.Point(0, control.ClientRectangle.Height), new System.Drawing.Point(control.ClientRectangle.Width, 0) };
            var outlinePath = new System.Drawing.Point[] { new System.Drawing.Point(control.ClientRectangle.Width - 1, control.ClientRectangle.Height - 1), new System.Drawing.Point(control.ClientRectangle.Width - 1, 0), new System.Drawing.Point(0, control.ClientRectangle.Height - 1) };
            e.Graphics.FillPolygon(new System.Drawing.SolidBrush(Color.FromArgb(235, 236, 239)), bgPath);
            e.Graphics.DrawPolygon(Pens.Gray, outlinePath);
        }
        /// <summary>
        /// Pushes the whole assistant state into the controls. Setting a control value can raise
        /// its change handler. Updating is held true for the whole method so that those handlers
        /// return early instead of replacing Assistant halfway through the refresh.
        /// </summary>
        private void UpdateForm()
        {
            if (Updating)
            {
                return;
            }

            Updating = true;

            // Results
            var results = Assistant.EstimatedResults;
            var calculated = Assistant.CalculatedResult;
            // Skip(n).FirstOrDefault yields null when fewer than n + 1 estimates exist. A null
            // estimate fills its slot with zeros, a 0 confidence bar and a disabled check box.
            var estimate0 = results.Skip(0).FirstOrDefault();
            var estimate1 = results.Skip(1).FirstOrDefault();
            var estimate2 = results.Skip(2).FirstOrDefault();
            // The render tab is only enabled while the selected result has been calculated.
            tabRender.PageEnabled = Assistant.SelectedResult?.IsCalculated ?? false;

            // Design criteria
            txtDesiredAverage.Value = Assistant.Criteria.Primary.TargetValue;
            txtDesiredLuminaireCount.Value = Assistant.Criteria.LuminaireCount.TargetValue;
            txtDesiredLightingPowerDensity.Value = Assistant.Criteria.LightingPowerDensity.TargetValue;
            // Only the text box matching the active criterion type shows its text; the other two
            // keep their values hidden.
            txtDesiredAverage.ShowText = Assistant.Criteria.Type == LuminaireLayoutAssistantCriterionType.Primary;
            txtDesiredLuminaireCount.ShowText = Assistant.Criteria.Type == LuminaireLayoutAssistantCriterionType.LuminaireCount;
            txtDesiredLightingPowerDensity.ShowText = Assistant.Criteria.Type == LuminaireLayoutAssistantCriterionType.LightingPowerDensity;

            // Calculated
            txtCalculatedAverage.Value = calculated?.Result ?? 0d;
            txtCalculatedLuminaireCount.Value = calculated?.LuminaireCount ?? 0d;
            txtCalculatedLightingPowerDensity.Value = calculated?.LightingPowerDensity ?? 0d;
            txtCalculatedAverage.HideText = calculated is null;
            txtCalculatedLuminaireCount.HideText = calculated is null;
            txtCalculatedLightingPowerDensity.HideText = calculated is null;

            // Estimated
            txtEstimatedAverage0.Value = estimate0?.Result ?? 0d;
            txtEstimatedAverage1.Value = estimate1?.Result ?? 0d;
            txtEstimatedAverage2.Value = estimate2?.Result ?? 0d;
            txtEstimatedLuminaireCount0.Value = estimate0?.LuminaireCount ?? 0d;
            txtEstimatedLuminaireCount1.Value = estimate1?.LuminaireCount ?? 0d;
            txtEstimatedLuminaireCount2.Value = estimate2?.LuminaireCount ?? 0d;
            txtEstimatedLightingPowerDensity0.Value = estimate0?.LightingPowerDensity ?? 0d;
            txtEstimatedLightingPowerDensity1.Value = estimate1?.LightingPowerDensity ?? 0d;
            txtEstimatedLightingPowerDensity2.Value = estimate2?.LightingPowerDensity ?? 0d;
            // Confidence is stored as a fraction and shown as a whole percent. 0.826 becomes 82.6,
            // which Convert.ToInt32 rounds to 83.
            prgConfidence0.Position = Convert.ToInt32(ValrefenUnitConversion.ConvertUnits(estimate0?.EstimationConfidence ?? 0d, Units.Fraction, Units.Percent));
            prgConfidence1.Position = Convert.ToInt32(ValrefenUnitConversion.ConvertUnits(estimate1?.EstimationConfidence ?? 0d, Units.Fraction, Units.Percent));
            prgConfidence2.Position = Convert.ToInt32(ValrefenUnitConversion.ConvertUnits(estimate2?.EstimationConfidence ?? 0d, Units.Fraction, Units.Percent));

            // Selected
            chkCalculatedLayout.Checked = Assistant.SelectedResult is not null && calculated == Assistant.SelectedResult;
            chkEstimatedLayout0.Checked = Assistant.SelectedResult is not null && estimate0 == Assistant.SelectedResult;
            chkEstimatedLayout1.Checked = Assistant.SelectedResult is not null && estimate1 == Assistant.SelectedResult;
            chkEstimatedLayout2.Checked = Assistant.SelectedResult is not null && estimate2 == Assistant.SelectedResult;
            // Selecting any estimate switches the view to the layout tab. Selecting the calculated
            // result leaves the current tab as it is.
            if (chkEstimatedLayout0.Checked || chkEstimatedLayout1.Checked || chkEstimatedLayout2.Checked)
            {
                tabViews.SelectedTabPage = tabLayout;
            }
            chkCalculatedLayout.Enabled = calculated is not null;
            chkEstimatedLayout0.Enabled = estimate0 is not null;
            chkEstimatedLayout1.Enabled = estimate1 is not null;
            chkEstimatedLayout2.Enabled = estimate2 is not null;
            txtCalculatedAverage.ValueBold = chkCalculatedLayout.Checked;
            txtEstimatedAverage0.ValueBold = chkEstimatedLayout0.Checked;
            txtEstimatedAverage1.ValueBold = chkEstimatedLayout1.Checked;
            txtEstimatedAverage2.ValueBold = chkEstimatedLayout2.Checked;
            txtCalculatedLuminaireCount.ValueBold = chkCalculatedLayout.Checked;
            txtEstimatedLuminaireCount0.ValueBold = chkEstimatedLayout0.Checked;
            txtEstimatedLuminaireCount1.ValueBold = chkEstimatedLayout1.Checked;
            txtEstimatedLuminaireCount2.ValueBold = chkEstimatedLayout2.Checked;
            txtCalculatedLightingPowerDensity.ValueBold = chkCalculatedLayout.Checked;
            txtEstimatedLightingPowerDensity0.ValueBold = chkEstimatedLayout0.Checked;
            txtEstimatedLightingPowerDensity1.ValueBold = chkEstimatedLayout1.Checked;
            txtEstimatedLightingPowerDensity2.ValueBold = chkEstimatedLayout2.Checked;

            // Rectangular layout
            if (Assistant.SelectedResult is not null)
            {
                txtCountX.Value = Assistant.SelectedResult.Layout.RectangularLayout.Final.Count.X;
                txtCountY.Value = Assistant.SelectedResult.Layout.RectangularLayout.Final.Count.Y;
                txtSpacingX.Value = Assistant.SelectedResult.Layout.RectangularLayout.Final.Spacing.X;
                txtSpacingY.Value = Assistant.SelectedResult.Layout.RectangularLayout.Final.Spacing.Y;
            }
            txtOffsetX.Value = Assistant.LayoutSettings.LayoutOffset.X;
            txtOffsetY.Value = Assistant.LayoutSettings.LayoutOffset.Y;

            // Layout inputs
            txtCountX.ReadOnly = !chkCountX.Checked;
            txtCountY.ReadOnly = !chkCountY.Checked;
            txtSpacingX.ReadOnly = !chkSpacingX.Checked;
            txtSpacingY.ReadOnly = !chkSpacingY.Checked;
            txtOffsetX.ReadOnly = !chkOffsetX.Checked;
            txtOffsetY.ReadOnly = !chkOffsetY.Checked;
            chkApplyGrid.Checked = Assistant.LayoutSettings.RectangularLayout.ApplyGrid;
            chkCenterGrid.Checked = Assistant.LayoutSettings.RectangularLayout.CenterGrid;
            txtGridSizeX.Value = Assistant.LayoutSettings.RectangularLayout.GridSize.X;
            txtGridSizeY.Value = Assistant.LayoutSettings.RectangularLayout.GridSize.Y;
            txtGridOffsetX.Value = Assistant.LayoutSettings.RectangularLayout.GridOffset.X;
            txtGridOffsetY.Value = Assistant.LayoutSettings.RectangularLayout.GridOffset.Y;
            txtLayoutRotation.Value = Assistant.LayoutSettings.LayoutRotation;
            txtLuminaireRotation.Value = Assistant.LayoutSettings.ItemRotation;
            txtBoundaryOffset.Value = Assistant.LayoutSettings.BoundaryOffset;
            txtMaskOffset.Value = Assistant.LayoutSettings.MaskOffset;
            cbxStagger.SelectedItem = Assistant.LayoutSettings.Stagger;

            // Actions
            btnCalculate.Enabled = Assistant.SelectedResult is not null;

            // Draw
            DrawLuminaireLayout(Assistant?.LayoutSettings, Assistant?.SelectedResult?.Layout);

            // Refresh
            Refresh();
            Updating = false;
        }
        /// <summary>
        /// Central path for replacing the assistant from the UI. The change delegate runs only when
        /// the form is not already updating, then the form is refreshed. The delegate is deferred
        /// so that it reads Assistant and control values at call time.
        /// </summary>
        private void OnAssistantChanged(Func<LuminaireLayoutAssistant> change)
        {
            if (Updating)
            {
                return;
            }
            Assistant = change();
            UpdateForm();
        }
        /// <summary>
        /// Applies the new criteria, then reselects the best estimate. This ordering means the best
        /// estimate is taken from the assistant with the new criteria, not the old one.
        /// </summary>
        private void OnCriteriaChanged(Func<LuminaireLayoutAssistantCriteria> change)
        {
            if (Updating)
            {
                return;
            }
            var criteria = change();
            Assistant = Assistant.WithCriteria(criteria);
            Assistant = Assistant.WithSelectedResult(Assistant.BestEstimate);
            UpdateForm();
        }
        /// <summary>
        /// Any layout setting change also resets the selection to the best estimate. It is routed
        /// through OnAssistantChanged, so it honours the Updating guard.
        /// </summary>
        private void OnLayoutSettingsChanged(Func<RegionLayout> change)
        {
            OnAssistantChanged(() => Assistant.WithLayoutSettings(change()).WithSelectedResultBestEstimate());
        }
        /// <summary>
        /// Assembles layout settings from the rectangular layout controls on top of the current
        /// Assistant.LayoutSettings. Count, spacing and offset use 0 on any axis whose check box is
        /// unticked. Grid size, grid offset and the continuous flags are always read from their
        /// controls.
        /// </summary>
        private RegionLayout CreateRectangularLayout()
        {
            var count = new Vector2(chkCountX.Checked ? txtCountX.Value : 0, chkCountY.Checked ? txtCountY.Value : 0);
            var spacing = new Vector2(chkSpacingX.Checked ? txtSpacingX.Value : 0, chkSpacingY.Checked ? txtSpacingY.Value : 0);
            var offset = new Vector2(chkOffsetX.Checked ? txtOffsetX.Value : 0, chkOffsetY.Checked ? txtOffsetY.Value : 0);
            bool applyGrid = chkApplyGrid.Checked;
            bool centerGrid = chkCenterGrid.Checked;
            var gridSize = new Vector2(txtGridSizeX.Value, txtGridSizeY.Value);
            var gridOffset = new Vector2(txtGridOffsetX.Value, txtGridOffsetY.Value);
            var rectangularInit = Assistant.LayoutSettings.RectangularLayout.Initial.WithCount(count).WithSpacing(spacing);
            var rectangularLayout = Assistant.LayoutSettings.RectangularLayout.WithInitial(rectangularInit).WithContinuousX(chkContinuousX.Checked).WithContinuousY(chkContinuousY.Checked);
            rectangularLayout = rectangularLayout.WithApplyGrid(applyGrid).WithCenterGrid(centerGrid).WithGridSize(gridSize).WithGridOffset(gridOffset);
            var layout = Assistant.LayoutSettings.WithRectangularLayout(rectangularLayout).WithLayoutOffset(offset);
            return layout;
        }
        /// <summary>
        /// Each desired-value box stores its target and also makes its own criterion the active
        /// type. Editing luminaire count, for example, switches the criterion to LuminaireCount.
        /// </summary>
        private void txtDesiredIlluminance_ValueChanged(object sender, EventArgs e)
        {
            OnCriteriaChanged(() => Assistant.Criteria.WithPrimary(Assistant.Criteria.Primary.WithTargetValue(txtDesiredAverage.Value)).WithType(LuminaireLayoutAssistantCriterionType.Primary));
        }
        private void txtDesiredLuminaireCount_ValueChanged(object sender, EventArgs e)
        {
            OnCriteriaChanged(() => Assistant.Criteria.WithLuminaireCount(Assistant.Criteria.LuminaireCount.WithTargetValue(txtDesiredLuminaireCount.Value)).WithType(LuminaireLayoutAssistantCriterionType.LuminaireCount));
        }
        private void txtDesiredLightingPowerDensity_ValueChanged(object sender, EventArgs e)
        {
            OnCriteriaChanged(() => Assistant.Criteria.WithLightingPowerDensity(Assistant.Criteria.LightingPowerDensity.WithTargetValue(txtDesiredLightingPowerDensity.Value)).WithType(LuminaireLayoutAssistantCriterionType.LightingPowerDensity));
        }
        /// <summary>
        /// Only a box becoming checked changes the selection. Unchecking raises the event but is
        /// ignored, and UpdateForm recomputes every box's state afterwards.
        /// </summary>
        private void chkCalculatedLayout_CheckedChanged(object sender, EventArgs e)
        {
            if (chkCalculatedLayout.Checked)
            {
                OnAssistantChanged(() => Assistant.WithSelectedResult(Assistant.CalculatedResult));
            }
        }
        private void chkEstimatedLayout0_CheckedChanged(object sender, EventArgs e)
        {
            if (chkEstimatedLayout0.Checked)
            {
                // Indexing directly relies on the box being enabled only when this estimate
                // exists, as UpdateForm arranges.
                OnAssistantChanged(() => Assistant.WithSelectedResult(Assistant.EstimatedResults[0]));
            }
        }
        private void chkEstimatedLayout1_CheckedChanged(object sender, EventArgs e)
        {
            if (chkEstimatedLayout1.Checked)
            {
                OnAssistantChanged(() => Assistant.WithSelectedResult(Assistant.EstimatedResults[1]));
            }
        }
        private void chkEstimatedLayout2_CheckedChanged(object sender, EventArgs e)
        {
            if (chkEstimatedLayout2.Checked)
            {
                OnAssistantChanged(() => Assistant.WithSelectedResult(Assistant.EstimatedResults[2]));
            }
        }
        /// <summary>
        /// Calculating and Calculated are called around the calculation of the selected layout. The
        /// Updating check stops a click that arrives during a form refresh.
        /// </summary>
        private void btnCalculate_Click(object sender, EventArgs e)
        {
            if (Updating)
            {
                return;
            }
            Calculating();
            Assistant = Assistant.Calculate(Assistant.SelectedResult.Layout);
            Calculated();
            UpdateForm();
        }
        private void cbxHistory_EditValueChanged(object sender, EventArgs e)
        {
            if (Updating)
            {
                return;
            }
            // Choosing a history record recalculates that record's layout. The history list is
            // rebuilt before the form is refreshed.
            if (cbxHistory.EditValue is CalculatedResultRecord record)
            {
                Calculating();
                Assistant = Assistant.Calculate(record.Result.Layout);
                Calculated();
                UpdateCalculationHistory();
                UpdateForm();
            }
        }
        private void RectangularLayout_Changed(object sender, EventArgs e)
        {
            OnLayoutSettingsChanged(() => CreateRectangularLayout());
        }
        private void chkOffsetX_CheckedChanged(object sender, EventArgs e)
        {
            ApplyLayoutOffset(chkOffsetX.Checked);
        }
        private void chkOffsetY_CheckedChanged(object sender, EventArgs e)
        {
            ApplyLayoutOffset(chkOffsetY.Checked);
        }
        /// <summary>
        /// Ticks or unticks all count, spacing and offset boxes together. Updating is held true
        /// while they change, so their own handlers, including this method re-entered through the
        /// offset boxes, return early. The layout is rebuilt once after the flag is cleared.
        /// </summary>
        private void ApplyLayoutOffset(bool value)
        {
            if (Updating)
            {
                return;
            }
            Updating = true;
            chkCountX.Checked = value;
            chkCountY.Checked = value;
            chkSpacingX.Checked = value;
            chkSpacingY.Checked = value;
            chkOffsetX.Checked = value;
            chkOffsetY.Checked = value;
            chkOffsetY.Checked = value;
            Updating = false;
            OnLayoutSettingsChanged(() => CreateRectangularLayout());
        }
        private void txtLayoutRotation_ValueChanged(object sender, EventArgs e)
        {
            OnLayoutSettingsChanged(() => Assistant.LayoutSettings.WithLayoutRotation(txtLayoutRotation.Value));
        }
        private void txtLuminaireRotation_ValueChanged(object sender, EventArgs e)
        {
            OnLayoutSettingsChanged(() => Assistant.LayoutSettings.WithItemRotation(txtLuminaireRotation.Value));
        }
        private void txtBoundaryOffset_ValueChanged(object sender, EventArgs e)
        {
            OnLayoutSettingsChanged(() => Assistant.LayoutSettings.WithBoundaryOffset(txtBoundaryOffset.Value));
        }
        private void txtMaskOffset_ValueChanged(object sender, EventArgs e)
        {
            OnLayoutSettingsChanged(() => Assistant.LayoutSettings.WithMaskOffset(txtMaskOffset.Value));
        }
        private void cbxStagger_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The selected item is cast straight to StaggerSpacing, so the combo box must contain
            // only StaggerSpacing values.
            OnLayoutSettingsChanged(() => Assistant.LayoutSettings.WithStagger((StaggerSpacing)cbxStagger.SelectedItem));
        }
        private void btnOK_Click(object sender, EventArgs e)
        {
            // The form closes when nothing is selected. Otherwise it closes only if
            // ApplyLayoutAssistantResults returns true, and stays open when that returns false.
            if (Assistant.SelectedResult is null || ApplyLayoutAssistantResults())
            {
                Close();
            }
        }
        private void btnApply_Click(object sender, EventArgs e)
        {
            // Applies without closing, and the returned result is ignored.
            if (Assistant.SelectedResult is not null)
            {
                ApplyLayoutAssistantResults();
            }
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
