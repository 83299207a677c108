/*
 * Binds the viewer's display-options menu and the calculation buttons to parameter objects, and
 * builds the status-strip buttons that pause, step or cancel a calculation. AddViewerDataBindings
 * first binds the calculation controls, then ties each display menu item to a DisplayParameters
 * property on Display. The calculation bindings are cleared before they are added, so a repeated
 * call rebinds to whatever object Helios.Calculation holds then. The viewer's status buttons are
 * found by the name constants that the Create methods assign, so the two must stay in step.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq.Expressions;
using System.Threading;
using System.Windows.Forms;

using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.UI;
using Valrefen.UI.OpenGL;

using Convert = System.Convert;
using Debug = System.Diagnostics.Debug;
using Environment = System.Environment;
using Task = System.Threading.Tasks.Task;
using Timer = System.Threading.Timer;

namespace Valrefen.HeliosViewer;

public partial class HeliosViewer
{
    /// <summary>
    /// Each menu item is looked up in the viewer by the Name of this form's matching item, so the
    /// viewer's copies must use the same names. A missing name makes the indexer and the `as` cast
    /// yield null, and the next member access throws NullReferenceException.
    /// </summary>
    private void AddViewerDataBindings(Viewer viewer)
    {
        // Calculation bindings are set up before any Display binding, independently of the display
        // options.
        Helios_CalculationParametersInitialized();

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuLuminousBox.Name] as ValrefenToolStripMenuItem).DataBindings.Add((ValrefenToolStripMenuItem _) => _.Checked, Display, (DisplayParameters _) => _.LuminousBox);
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuDaylightDirection.Name] as ValrefenToolStripMenuItem).DataBindings.Add((ValrefenToolStripMenuItem _) => _.Checked, Display, (DisplayParameters _) => _.TransitionSurfaceOrientaionVectors);
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuDaylightMeters.Name] as ValrefenToolStripMenuItem).DataBindings.Add((ValrefenToolStripMenuItem _) => _.Checked, Display, (DisplayParameters _) => _.AnnualDaylightMeters);

        // Enum.GetValues returns the values ordered by their numeric value.
        var modes = Enum.GetValues(typeof(HR_DisplayMode));
        // Array.Sort(keys, items) reorders modes so they follow their names alphabetically, so the
        // Mode combo lists modes by name. The other enum combos keep value order.
        Array.Sort(Enum.GetNames(typeof(HR_DisplayMode)), modes);

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuDisplayMode.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataSource = modes;
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuDisplayMode.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataBindings.Add((ValrefenComboBox _) => _.SelectedItem, Display, (DisplayParameters _) => _.Mode);

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuLightComponent.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(HR_DisplayComponent));
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuLightComponent.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataBindings.Add((ValrefenComboBox _) => _.SelectedItem, Display, (DisplayParameters _) => _.Exitance);

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuEnvironment.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(HR_DisplayEnvironment));
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuEnvironment.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataBindings.Add((ValrefenComboBox _) => _.SelectedItem, Display, (DisplayParameters _) => _.Environment);

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuExposure.Name] as ValrefenToolStripNumericTextbox).Textbox.DataBindings.Add((ValrefenNumericTextbox _) => _.Value, Display, (DisplayParameters _) => _.Exposure);
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuGamma.Name] as ValrefenToolStripNumericTextbox).Textbox.DataBindings.Add((ValrefenNumericTextbox _) => _.Value, Display, (DisplayParameters _) => _.Gamma);

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuColorTemperatureMode.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(ColorTemperatureMode));
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuColorTemperatureMode.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataBindings.Add((ValrefenComboBox _) => _.SelectedItem, Display, (DisplayParameters _) => _.ColorTemperatureMode);
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuColorTemperature.Name] as ValrefenToolStripNumericTextbox).Textbox.DataBindings.Add((ValrefenNumericTextbox _) => _.Value, Display, (DisplayParameters _) => _.ColorTemperature);
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuColorTemperature.Name] as ValrefenToolStripNumericTextbox).Textbox.DataBindings.Add((ValrefenNumericTextbox _) => _.ReadOnly, Display, (DisplayParameters _) => _.ColorTemperatureReadOnly);

        (viewer.mnuDisplayOptions.DropDownItems[this.mnuIlluminanceUnits.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataSource = new Units[] { Units.Lux, Units.Footcandles };
        (viewer.mnuDisplayOptions.DropDownItems[this.mnuIlluminanceUnits.Name] as ValrefenToolStripComboBox).ComboBox.ComboBox.DataBindings.Add((ValrefenComboBox _) => _.SelectedItem, Display, (DisplayParameters _) => _.IlluminanceUnits);

    }

    /// <summary>
    /// Refreshes both sets of Enabled bindings against the current Helios.Calculation. The status
    /// buttons are taken from the Viewer property rather than from a parameter.
    /// </summary>
    private void Helios_CalculationParametersInitialized()
    {
        // Rebinds the form's own toolbar and menu controls.
        UpdateCalculationDataBindings();
        // Rebinds the status-strip copies of the pause, step and cancel buttons.
        UpdateViewerCalculationDataBindings(Viewer);
    }

    /// <summary>
    /// Each control's Enabled state follows one *Allowed flag of CalculationParameters, so the
    /// calculation object decides which actions are available.
    /// </summary>
    private void UpdateCalculationDataBindings()
    {
        // Clearing first keeps a repeated call from stacking a second Enabled binding on the same
        // control.
        btnCalculate.DataBindings.Clear();
        btnPauseResume.DataBindings.Clear();
        btnNextCalculationStep.DataBindings.Clear();
        btnCancelCalculation.DataBindings.Clear();
        this.mnuRaytrace.DataBindings.Clear();
        btnCalculationSettings.DataBindings.Clear();

        btnCalculate.DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.CalculateAllowed);
        btnPauseResume.DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.PauseResumeAllowed);
        btnNextCalculationStep.DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.NextCalculationStepAllowed);
        btnCancelCalculation.DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.CancelAllowed);
        this.mnuRaytrace.DataBindings.Add((ValrefenToolStripSplitButton _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.RaytraceAllowed);
        btnCalculationSettings.DataBindings.Add((ValrefenToolStripSplitButton _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.ChangeSettingsAllowed);
    }

    /// <summary>
    /// The status-strip buttons mirror the enabled state of the main toolbar's pause, step and
    /// cancel buttons through the same flags. Each lookup is by name, so a missing button makes the
    /// cast yield null.
    /// </summary>
    private void UpdateViewerCalculationDataBindings(Viewer viewer)
    {
        (viewer.tlbStatus.Items[PauseResumeButtonName] as ValrefenToolStripButton).DataBindings.Clear();
        (viewer.tlbStatus.Items[NextCalculationStepButtonName] as ValrefenToolStripButton).DataBindings.Clear();
        (viewer.tlbStatus.Items[CancelCalculationButtonName] as ValrefenToolStripButton).DataBindings.Clear();

        (viewer.tlbStatus.Items[PauseResumeButtonName] as ValrefenToolStripButton).DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.PauseResumeAllowed);
        (viewer.tlbStatus.Items[NextCalculationStepButtonName] as ValrefenToolStripButton).DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.NextCalculationStepAllowed);
        (viewer.tlbStatus.Items[CancelCalculationButtonName] as ValrefenToolStripButton).DataBindings.Add((ValrefenToolStripMenuItem _) => _.Enabled, Helios.Calculation, (CalculationParameters _) => _.CancelAllowed);
    }

    /// <summary>
    /// Builds the status-strip pause/resume button; its Name must equal PauseResumeButtonName for
    /// UpdateViewerCalculationDataBindings to find it.
    /// </summary>
    private ValrefenToolStripButton CreatePauseResumeCalculationButton()
    {
        ValrefenToolStripButton control = new ValrefenToolStripButton();
        control.Name = HeliosViewer.PauseResumeButtonName;
        control.Image = Valrefen.HeliosViewer.My.Resources.Resources.PauseCalculation;
        control.Text = "Pause or Resume Calculation";
        // With image-only display the Text is not drawn, but it stays the item's descriptive text.
        control.DisplayStyle = ToolStripItemDisplayStyle.Image;
        // Shares the click handler with the main form's pause/resume control, so both buttons run
        // the same action.
        control.Click += this.btnPauseResume_Click;
        return control;
    }

    /// <summary>
    /// Builds the status-strip step button under NextCalculationStepButtonName, which the binding
    /// lookup depends on.
    /// </summary>
    private ValrefenToolStripButton CreateNextCalculationStepButton()
    {
        ValrefenToolStripButton control = new ValrefenToolStripButton();
        control.Name = HeliosViewer.NextCalculationStepButtonName;
        control.Image = Valrefen.HeliosViewer.My.Resources.Resources.NextCalculationStep;
        control.Text = "Next Calculation Step";
        control.DisplayStyle = ToolStripItemDisplayStyle.Image;
        // Clicking runs the same handler as the main form's next-step control.
        control.Click += this.btnNextCalculationStep_Click;
        return control;
    }

    /// <summary>
    /// Builds the status-strip cancel button under CancelCalculationButtonName, which the binding
    /// lookup depends on.
    /// </summary>
    private ValrefenToolStripButton CreateCancelCalculationButton()
    {
        ValrefenToolStripButton control = new ValrefenToolStripButton();
        control.Name = HeliosViewer.CancelCalculationButtonName;
        control.Image = Valrefen.HeliosViewer.My.Resources.Resources.CancelCalculation;
        control.Text = "Cancel Calculation";
        control.DisplayStyle = ToolStripItemDisplayStyle.Image;
        // Clicking runs the same cancel handler as the main form's cancel control.
        control.Click += this.btnCancelCalculation_Click;
        return control;
    }
}
