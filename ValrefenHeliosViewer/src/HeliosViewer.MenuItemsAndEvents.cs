/*
 * Handles the viewer control's menu and toolbar commands and its reactions to events raised by the
 * Helios engine. The Create methods build new toolstrip items that copy their settings from the
 * designer-created mnu fields, with DPI awareness switched off. Engine events for opening, loading
 * and closing an environment, for calculation progress and state, for calc point results and for
 * raytracing update the title, the progress bars, the status buttons, the metric list and whether
 * the control is enabled. Those handlers redraw through UpdateDisplay. Button handlers open and
 * save files, start and steer calculations, and show settings dialogs. The calculation and
 * daylighting dialogs share the ChildForm field and a "Recalculation Required!" hint that follows
 * that form while it is open.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Versioning;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraBars;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Graphics;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.UI;
using Valrefen.UI.OpenGL;
using Valrefen.WeatherData;
using Strings = Microsoft.VisualBasic.Strings;

namespace Valrefen.HeliosViewer;

public partial class HeliosViewer : UserControl
{
	/// <summary>
	/// Each Create method returns a new item that copies only the properties listed from its
	/// template mnu field; properties not listed keep the new item's own defaults.
	/// </summary>
	private ValrefenToolStripMenuItem CreateShowLuminousBoxMenuItem()
	{
		return new ValrefenToolStripMenuItem
		{
			CheckOnClick = mnuLuminousBox.CheckOnClick,
			ChildMode = mnuLuminousBox.ChildMode,
			Name = mnuLuminousBox.Name,
			OptionMode = mnuLuminousBox.OptionMode,
			Text = mnuLuminousBox.Text
		};
	}

	private ValrefenToolStripMenuItem CreateShowDaylightDirectionMenuItem()
	{
		return new ValrefenToolStripMenuItem
		{
			CheckOnClick = mnuDaylightDirection.CheckOnClick,
			ChildMode = mnuDaylightDirection.ChildMode,
			Name = mnuDaylightDirection.Name,
			OptionMode = mnuDaylightDirection.OptionMode,
			Text = mnuDaylightDirection.Text
		};
	}

	private ValrefenToolStripMenuItem CreateShowDaylightMetersMenuItem()
	{
		return new ValrefenToolStripMenuItem
		{
			CheckOnClick = mnuDaylightMeters.CheckOnClick,
			ChildMode = mnuDaylightMeters.ChildMode,
			Name = mnuDaylightMeters.Name,
			OptionMode = mnuDaylightMeters.OptionMode,
			Text = mnuDaylightMeters.Text
		};
	}

	/// <summary>
	/// Combo box copies turn DpiAware off and copy the label, widths and colors from the template's
	/// inner ComboBox, plus the outer BackColor and Name; no data source or selected value is
	/// copied here.
	/// </summary>
	private ValrefenToolStripComboBox CreateDisplayModeMenuItem()
	{
		return new ValrefenToolStripComboBox
		{
			BackColor = mnuDisplayMode.BackColor,
			ComboBox =
			{
				DpiAware = false,
				BackColor = mnuDisplayMode.ComboBox.BackColor,
				Label = mnuDisplayMode.ComboBox.Label,
				LabelVisible = mnuDisplayMode.ComboBox.LabelVisible,
				LabelWidth = mnuDisplayMode.ComboBox.LabelWidth,
				ValueWidth = mnuDisplayMode.ComboBox.ValueWidth
			},
			Name = mnuDisplayMode.Name
		};
	}

	private ValrefenToolStripComboBox CreateLightComponentMenuItem()
	{
		return new ValrefenToolStripComboBox
		{
			BackColor = mnuLightComponent.BackColor,
			ComboBox =
			{
				DpiAware = false,
				BackColor = mnuLightComponent.ComboBox.BackColor,
				Label = mnuLightComponent.ComboBox.Label,
				LabelVisible = mnuLightComponent.ComboBox.LabelVisible,
				LabelWidth = mnuLightComponent.ComboBox.LabelWidth,
				ValueWidth = mnuLightComponent.ComboBox.ValueWidth
			},
			Name = mnuLightComponent.Name
		};
	}

	private ValrefenToolStripComboBox CreateEnvironmentMenuItem()
	{
		return new ValrefenToolStripComboBox
		{
			BackColor = mnuEnvironment.BackColor,
			ComboBox =
			{
				DpiAware = false,
				BackColor = mnuEnvironment.ComboBox.BackColor,
				Label = mnuEnvironment.ComboBox.Label,
				LabelVisible = mnuEnvironment.ComboBox.LabelVisible,
				LabelWidth = mnuEnvironment.ComboBox.LabelWidth,
				ValueWidth = mnuEnvironment.ComboBox.ValueWidth
			},
			Name = mnuEnvironment.Name
		};
	}

	/// <summary>
	/// Numeric text box copies carry the template's MinimumValue to MaximumValue range, increment
	/// and ValueMode, but not its current value.
	/// </summary>
	private ValrefenToolStripNumericTextbox CreateExposureMenuItem()
	{
		return new ValrefenToolStripNumericTextbox
		{
			Name = mnuExposure.Name,
			Textbox =
			{
				DpiAware = false,
				DisplayValueIncrement = mnuExposure.Textbox.DisplayValueIncrement,
				Label = mnuExposure.Textbox.Label,
				LabelVisible = mnuExposure.Textbox.LabelVisible,
				LabelWidth = mnuExposure.Textbox.LabelWidth,
				MaximumValue = mnuExposure.Textbox.MaximumValue,
				MinimumValue = mnuExposure.Textbox.MinimumValue,
				ValueMode = mnuExposure.Textbox.ValueMode,
				ValueWidth = mnuExposure.Textbox.ValueWidth
			}
		};
	}

	private ValrefenToolStripNumericTextbox CreateGammaMenuItem()
	{
		return new ValrefenToolStripNumericTextbox
		{
			Name = mnuGamma.Name,
			Textbox =
			{
				DpiAware = false,
				DisplayValueIncrement = mnuGamma.Textbox.DisplayValueIncrement,
				Label = mnuGamma.Textbox.Label,
				LabelVisible = mnuGamma.Textbox.LabelVisible,
				LabelWidth = mnuGamma.Textbox.LabelWidth,
				MaximumValue = mnuGamma.Textbox.MaximumValue,
				MinimumValue = mnuGamma.Textbox.MinimumValue,
				ValueMode = mnuGamma.Textbox.ValueMode,
				ValueWidth = mnuGamma.Textbox.ValueWidth
			}
		};
	}

	private ValrefenToolStripComboBox CreateColorTemperatureModeMenuItem()
	{
		return new ValrefenToolStripComboBox
		{
			BackColor = mnuColorTemperatureMode.BackColor,
			ComboBox =
			{
				DpiAware = false,
				BackColor = mnuColorTemperatureMode.ComboBox.BackColor,
				Label = mnuColorTemperatureMode.ComboBox.Label,
				LabelVisible = mnuColorTemperatureMode.ComboBox.LabelVisible,
				LabelWidth = mnuColorTemperatureMode.ComboBox.LabelWidth,
				ValueWidth = mnuColorTemperatureMode.ComboBox.ValueWidth
			},
			Name = mnuColorTemperatureMode.Name
		};
	}

	/// <summary>
	/// Besides the range and layout that the exposure and gamma copies take, this copy also takes
	/// the delayed update mode and interval and the units display and value settings.
	/// </summary>
	private ValrefenToolStripNumericTextbox CreateColorTemperatureMenuItem()
	{
		return new ValrefenToolStripNumericTextbox
		{
			Name = mnuColorTemperature.Name,
			Textbox =
			{
				DpiAware = false,
				DisplayValueIncrement = mnuColorTemperature.Textbox.DisplayValueIncrement,
				Label = mnuColorTemperature.Textbox.Label,
				LabelVisible = mnuColorTemperature.Textbox.LabelVisible,
				LabelWidth = mnuColorTemperature.Textbox.LabelWidth,
				MaximumValue = mnuColorTemperature.Textbox.MaximumValue,
				MinimumValue = mnuColorTemperature.Textbox.MinimumValue,
				ValueMode = mnuColorTemperature.Textbox.ValueMode,
				ValueWidth = mnuColorTemperature.Textbox.ValueWidth,
				ValueUpdateMode = mnuColorTemperature.Textbox.ValueUpdateMode,
				ValueUpdateDelayInterval = mnuColorTemperature.Textbox.ValueUpdateDelayInterval,
				UnitsVisible = mnuColorTemperature.Textbox.UnitsVisible,
				UnitsWidth = mnuColorTemperature.Textbox.UnitsWidth,
				DisplayUnits = mnuColorTemperature.Textbox.DisplayUnits,
				ValueUnits = mnuColorTemperature.Textbox.ValueUnits
			}
		};
	}

	/// <summary>
	/// The enabled argument is the only setting not taken from the template, so the caller decides
	/// whether the units selector can be used.
	/// </summary>
	private ValrefenToolStripComboBox CreateIlluminanceUnitsMenuItem(bool enabled)
	{
		return new ValrefenToolStripComboBox
		{
			BackColor = mnuIlluminanceUnits.BackColor,
			ComboBox =
			{
				DpiAware = false,
				BackColor = mnuIlluminanceUnits.ComboBox.BackColor,
				Label = mnuIlluminanceUnits.ComboBox.Label,
				LabelVisible = mnuIlluminanceUnits.ComboBox.LabelVisible,
				LabelWidth = mnuIlluminanceUnits.ComboBox.LabelWidth,
				ValueWidth = mnuIlluminanceUnits.ComboBox.ValueWidth
			},
			Name = mnuIlluminanceUnits.Name,
			Enabled = enabled
		};
	}

	/// <summary>
	/// The redraw keeps the current view, and it runs only when Display.RefreshDisplay is set;
	/// DisplayPropertyChanged is raised either way, with this control as sender and the original
	/// event args.
	/// </summary>
	private void Display_PropertyChanged(object sender, PropertyChangedEventArgs e)
	{
		if (Display.RefreshDisplay)
		{
			UpdateDisplay(applyDefaultView: false);
		}
		this.DisplayPropertyChanged?.Invoke(this, e);
	}

	/// <summary>
	/// GetProgress fills three values through ref arguments: the first drives Viewer.Progress, the
	/// second ProgressTotal and the third the feedback text; the 0.0 and null start values remain
	/// if it sets none.
	/// </summary>
	private void Helios_UpdateProgress()
	{
		double value = 0.0;
		double value2 = 0.0;
		string value3 = null;
		Helios.GetProgress(ref value, ref value2, ref value3);
		switch (Helios.Calculation.ControlState)
		{
		case CalculationControlState.InProgress:
			Viewer.ProgressVisible = true;
			Viewer.ProgressTotalVisible = true;
			// A negative first value shows a marquee and skips both numeric updates, so -1.0
			// leaves ProgressTotal unchanged even if the second value is set.
			if (value < 0.0)
			{
				Viewer.ProgressMarquee();
			}
			else
			{
				Viewer.Progress(value);
				Viewer.ProgressTotal(value2);
			}
			// While running, an empty message leaves the previous feedback text in place; in the
			// finished states below the text is passed to Feedback even when null or empty.
			if (!value3.IsNullOrEmpty())
			{
				Viewer.Feedback(value3);
			}
			break;
		case CalculationControlState.Complete:
			Viewer.ProgressVisible = false;
			Viewer.ProgressTotalVisible = false;
			Viewer.Feedback(value3);
			break;
		case CalculationControlState.Final:
			Viewer.ProgressVisible = false;
			Viewer.ProgressTotalVisible = false;
			Viewer.Feedback(value3);
			break;
		case CalculationControlState.Canceled:
			Viewer.ProgressVisible = false;
			Viewer.ProgressTotalVisible = false;
			Viewer.Feedback(value3);
			break;
		// Paused and None leave the progress display exactly as it was.
		case CalculationControlState.Paused:
		case CalculationControlState.None:
			break;
		}
	}

	private void Helios_UpdateDisplayViewer(DisplayParameters display)
	{
		// The engine names the DisplayParameters it changed, and only a match with this viewer's
		// Display under == leads to a redraw.
		if (Display == display)
		{
			UpdateDisplay();
		}
	}

	/// <summary>
	/// Display is pushed into the renderer, then the view renderer, then the viewer before Redraw,
	/// so the frame uses the new settings; nothing is drawn while Helios is null.
	/// </summary>
	public void UpdateDisplay(bool applyDefaultView = false)
	{
		if (Helios != null)
		{
			Renderer.UpdateRenderer(Display);
			Renderer.UpdateViewRenderer(Viewer.ViewRenderer, Display);
			Renderer.UpdateViewer(Viewer, Display);
			Viewer.Redraw(applyDefaultView);
		}
	}

	private void Helios_EnvironmentOpened()
	{
		HandleNewEnvironment();
	}

	private void Helios_EnvironmentLoaded()
	{
		HandleNewEnvironment();
	}

	private void Helios_EnvironmentClosed()
	{
		HandleNewEnvironment();
	}

	/// <summary>
	/// The opened, loaded and closed events all land here, so every environment change rebuilds the
	/// title, bindings and command visibility the same way. For an environment named "Office" the
	/// title becomes "Office • " followed by TitleBase.
	/// </summary>
	private void HandleNewEnvironment()
	{
		if (Helios.EnvironmentInitialized)
		{
			Title = Helios.EnvironmentName + " • " + TitleBase;
		}
		else
		{
			Title = TitleBase;
		}
		Display.HorticultureEnviornment = Helios.HorticultureEnviornment;
		UpdateDataBindings();
		// Assigning the property to itself runs its setter again with the current value for the
		// new environment.
		ExtraneousCommandsVisible = ExtraneousCommandsVisible;
		// The daylighting button also stays visible when extraneous commands are shown, even if
		// daylighting is off.
		btnDaylighting.Visible = Helios.Daylighting.DaylightEnabled || ExtraneousCommandsVisible;
		// The new environment is drawn before the view fits it.
		if (Helios.EnvironmentInitialized)
		{
			UpdateDisplay();
		}
		// Zooming runs even when no environment is initialized, e.g. right after a close.
		ZoomExtents();
	}

	/// <summary>
	/// With Display.SuppressAutomaticZoomExtents set, every call through this method, including the
	/// one after an environment change, skips Viewer.ZoomExtents.
	/// </summary>
	public void ZoomExtents()
	{
		if (!Display.SuppressAutomaticZoomExtents)
		{
			Viewer.ZoomExtents(true);
		}
	}

	/// <summary>
	/// The pause, step and cancel buttons appear before the redraw, and this redraw applies the
	/// default view.
	/// </summary>
	private void Helios_CalculationStarting()
	{
		SetCalculationButtonVisibility(Viewer, visible: true);
		UpdateDisplay(applyDefaultView: true);
	}

	private void Helios_CalculationCanceled()
	{
		SetCalculationButtonVisibility(Viewer, visible: false);
	}

	private void Helios_CalculationComplete()
	{
		SetCalculationButtonVisibility(Viewer, visible: false);
	}

	/// <summary>
	/// The buttons are looked up by name in the viewer's status toolbar, so the three name
	/// constants must match items in tlbStatus.
	/// </summary>
	private void SetCalculationButtonVisibility(Viewer viewer, bool visible)
	{
		viewer.tlbStatus.Items[PauseResumeButtonName].Visible = visible;
		viewer.tlbStatus.Items[NextCalculationStepButtonName].Visible = visible;
		viewer.tlbStatus.Items[CancelCalculationButtonName].Visible = visible;
	}

	/// <summary>
	/// Rebuilds the metric list after calc points are computed; with annual daylight results the
	/// daylight metrics stay listed. A missing or empty result set clears the combo box. The
	/// selected metric is reset to the first available one when it is no longer offered, and this
	/// check happens before the direct-only substitution below.
	/// </summary>
	private void Helios_CalcPointsCalculated()
	{
		if (Helios?.AnnualDaylightElementMeterResults != null)
		{
			Helios_AnnualDaylightResultsCalculated();
			return;
		}
		// The comparison with false is true when Helios or any link in the chain is null as well
		// as when the results list is empty, so all of those cases clear the combo box.
		if (Helios?.CalcPointsResults?.Results.IsNullOrEmptyValrefen() != false)
		{
			mnuCalcPointsMetric.ComboBox.ComboBox.DataSource = null;
			return;
		}
		List<Metric> list = Helios.CalcPointsResultsMetrics;
		// If, for example, Display holds Luminance but the list is only illuminance metrics,
		// Display switches to the first listed metric, or to the enum default when the list is
		// empty.
		if (!list.Contains(Display.CalcPointsMetric))
		{
			Display.CalcPointsMetric = list.FirstOrDefault();
		}
		// In a direct-only environment, a list such as [VerticalIlluminance, X] becomes
		// [Illuminance, X], with Illuminance placed first.
		if (list.Contains(Metric.VerticalIlluminance) && Helios.DirectOnlyEnviornment)
		{
			list.Remove(Metric.VerticalIlluminance);
			list = list.Prepend(Metric.Illuminance).ToList();
		}
		mnuCalcPointsMetric.ComboBox.ComboBox.DataSource = list;
	}

	private void Helios_AnnualDaylightResultsCalculated()
	{
		// Every DaylightMetric value is converted with ToMetric in enum declaration order, so this
		// list does not depend on which results were calculated.
		DaylightMetric[] source = (DaylightMetric[])Enum.GetValues(typeof(DaylightMetric));
		List<Metric> dataSource = source.Cast<DaylightMetric>().Select((DaylightMetric m) => m.ToMetric()).ToList();
		mnuCalcPointsMetric.ComboBox.ComboBox.DataSource = dataSource;
	}

	private void Helios_DaylightingSunBelowHorizon()
	{
		// The first line gets 80 trailing spaces from Strings.Space before the line break and the
		// second instruction line.
		string text = "The sun is at or below the horizon." + Strings.Space(80) + Environment.NewLine + "Modify the daylighting parameters to calculate.";
		string caption = "¿Daylighting at Night? • " + Title;
		MessageBox.Show(text, caption);
	}

	private void btnOpen_Click(object sender, EventArgs e)
	{
		OpenFile();
	}

	/// <summary>
	/// A canceled dialog returns null and File.Exists returns false for null, so nothing opens; the
	/// debug flag is copied from the Debug button before each open.
	/// </summary>
	private void OpenFile()
	{
		// FilterIndex 1 in the dialog selects the first entry of this filter, the world files.
		string text = GetOpenFileName(Helios.EnvironmentFilePath, "Helios World Files (*.wld)|*.wld|Helios Radiosity Solution Files (*.rsf)|*.rsf|Helios Environment Files (*.env)|*.env|All Files (*.*)|*.*");
		if (File.Exists(text))
		{
			Helios.DebugMode = btnDebug.Checked;
			Helios.OpenOrLoadEnvironment(text, true);
		}
	}

	/// <summary>
	/// The dialog starts on the file name and folder split from defaultFilePath. Any result other
	/// than OK returns null.
	/// </summary>
	private string GetOpenFileName(string defaultFilePath, string filter)
	{
		using (OpenFileDialog openFileDialog = new OpenFileDialog())
		{
			openFileDialog.FileName = Path.GetFileName(defaultFilePath);
			openFileDialog.InitialDirectory = Path.GetDirectoryName(defaultFilePath);
			if (!filter.IsNullOrEmpty())
			{
				openFileDialog.Filter = filter;
			}
			openFileDialog.FilterIndex = 1;
			openFileDialog.RestoreDirectory = true;
			openFileDialog.Multiselect = true;
			if (openFileDialog.ShowDialog() == DialogResult.OK)
			{
				return openFileDialog.FileName;
			}
		}
		return null;
	}

	private void btnSave_Click(object sender, EventArgs e)
	{
		SaveFile();
	}

	private void SaveFile()
	{
		// Only the exact lowercase extensions .rsf and .ddf lead to a save; any other ending, such
		// as one chosen under All Files, saves nothing.
		string saveFileName = Helios.EnvironmentFilePath.GetSaveFileName("Helios Radiosity Solution Files (*.rsf)|*.rsf|Helios Display Data Files (*.ddf)|*.ddf|All Files (*.*)|*.*");
		if (string.IsNullOrEmpty(saveFileName))
		{
			return;
		}
		switch (Path.GetExtension(saveFileName))
		{
		case ".rsf":
			Helios.SaveEnvironment(saveFileName);
			break;
		case ".ddf":
			Helios.SaveDisplayData(saveFileName);
			break;
		}
	}

	private void btnCalculate_Click(object sender, EventArgs e)
	{
		Helios.Calculate();
	}

	private void btnPauseResume_Click(object sender, EventArgs e)
	{
		Helios.PauseResumeCalculation();
	}

	private void btnNextCalculationStep_Click(object sender, EventArgs e)
	{
		Helios.NextCalculationStep();
	}

	private void btnCancelCalculation_Click(object sender, EventArgs e)
	{
		Helios.CancelCalculation();
	}

	/// <summary>
	/// The dialog is tracked in ChildForm so the recalculation hint can anchor to it, and both
	/// flags are cleared first so that after the dialog they reflect only changes made in it.
	/// </summary>
	private void btnCalculationSettings_Click(object sender, EventArgs e)
	{
		if (Helios.CalculationSettings == null)
		{
			return;
		}
		ValrefenSettingsProviderInfo settingsProvider = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "CalculationSettingsForm.settings", true);
		using SettingsForm<RadiosityParameters> settingsForm = new SettingsForm<RadiosityParameters>("Calculation Settings", Helios.CalculationSettings.Radiosity, calculatedOnly: true, automap: false, settingsProvider, HeliosViewerSettings.CalculationSettingsHelpTopicProvider);
		ChildForm = settingsForm;
		settingsForm.SettingsResetToDefaults += ResetCalculationSettings;
		Helios.CalculationSettings.RecalculationIsRequired += ShowRecalcToolTip;
		// Moving or resizing the dialog re-places the hint through RefreshRecalcToolTip.
		ChildForm.SizeChanged += RefreshRecalcToolTip;
		ChildForm.Move += RefreshRecalcToolTip;
		settingsForm.ExpandAllRows();
		Helios.CalculationSettings.ReloadEnvironmentRequired = false;
		Helios.CalculationSettings.RecalculationRequired = false;
		if (settingsForm.ShowDialog() == DialogResult.OK)
		{
			Helios.CalculationSettings.Radiosity = settingsForm.Settings;
			Helios.SaveCalculationSettings();
			// A required reload takes precedence, so a recalculation flag is not separately acted
			// on when both are set.
			if (Helios.CalculationSettings.ReloadEnvironmentRequired)
			{
				Helios.OpenOrLoadEnvironment(Helios.EnvironmentFilePath, true);
			}
			else if (Helios.CalculationSettings.RecalculationRequired)
			{
				Helios.InvalidateCalculation();
			}
		}
		// Settings are reloaded and the hint hidden whether the dialog ended with OK or not,
		// before the engine subscription is removed and ChildForm cleared.
		Helios.LoadCalculationSettings();
		HideRecalcToolTip();
		Helios.CalculationSettings.RecalculationIsRequired -= ShowRecalcToolTip;
		ChildForm = null;
	}

	/// <summary>
	/// The second form argument is true whenever the calculation is not Complete; electric-light
	/// daylighting is allowed only outside AnnualDaylight mode, and annual daylighting only in that
	/// mode with a capable engine.
	/// </summary>
	private void btnDaylighting_Click(object sender, EventArgs e)
	{
		if (Helios.CalculationSettings == null)
		{
			return;
		}
		using DaylightParametersForm daylightParametersForm = new DaylightParametersForm(Helios.CalculationSettings.Daylighting, Helios.Calculation.ControlState != CalculationControlState.Complete, HeliosViewerSettings.EnableDaylightAllowed, HeliosViewerSettings.EnableDaylightElectricLightAllowed && ViewerMode != Globals.Mode.AnnualDaylight, HeliosViewerSettings.EnableAnnualDaylightAllowed && Helios.AnnualDaylightCapable && ViewerMode == Globals.Mode.AnnualDaylight, HeliosViewerSettings.SiteDatabaseFilePath, HeliosViewerSettings.WeatherDatabaseFilePath, null, HeliosViewerSettings.DaylightParametersHelpTopicProvider);
		daylightParametersForm.SiteFormHelpTopicProvider = HeliosViewerSettings.WeatherSiteHelpTopicProvider;
		daylightParametersForm.StationFormHelpTopicProvider = HeliosViewerSettings.WeatherStationHelpTopicProvider;
		ChildForm = daylightParametersForm;
		Helios.CalculationSettings.RecalculationIsRequired += ShowRecalcToolTip;
		ChildForm.SizeChanged += RefreshRecalcToolTip;
		ChildForm.Move += RefreshRecalcToolTip;
		Helios.CalculationSettings.ReloadEnvironmentRequired = false;
		Helios.CalculationSettings.RecalculationRequired = false;
		if (daylightParametersForm.ShowDialog() == DialogResult.OK)
		{
			Helios.CalculationSettings.Daylighting = daylightParametersForm.Daylighting;
			Helios.SaveCalculationSettings();
			if (Helios.CalculationSettings.ReloadEnvironmentRequired)
			{
				Helios.OpenOrLoadEnvironment(Helios.EnvironmentFilePath, true);
			}
			else if (Helios.CalculationSettings.RecalculationRequired)
			{
				Helios.InvalidateCalculation();
			}
		}
		Helios.LoadCalculationSettings();
		HideRecalcToolTip();
		Helios.CalculationSettings.RecalculationIsRequired -= ShowRecalcToolTip;
		ChildForm = null;
	}

	/// <summary>
	/// The summary dialog's result is ignored. In a horticulture environment the luminance and
	/// illuminance sections are set to null; otherwise illuminance is converted to the display's
	/// units first.
	/// </summary>
	private void btnCalculationSummary_Click(object sender, EventArgs e)
	{
		ValrefenSettingsProviderInfo settingsProvider = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "CalculationSummaryForm.settings", true);
		CalculationSummary settings = Helios.CalculationSummary;
		if (Helios.HorticultureEnviornment)
		{
			settings.Environment.Luminance = null;
			settings.Environment.Illuminance = null;
		}
		else
		{
			settings.Environment.Illuminance.SetIlluminanceUnits(Display.IlluminanceUnits);
		}
		using SettingsForm<CalculationSummary> settingsForm = new SettingsForm<CalculationSummary>("Calculation Summary", settings, calculatedOnly: false, automap: true, settingsProvider, HeliosViewerSettings.CalculationSummaryHelpTopicProvider);
		settingsForm.ExpandAllRows();
		settingsForm.ShowDialog();
	}

	/// <summary>
	/// Viewport, viewpoint and background are captured at click time; each raytrace window is
	/// modeless and kept in RaytraceViewers, so several can be open at once.
	/// </summary>
	private void mnuRaytrace_Click(object sender, EventArgs e)
	{
		Viewport viewport = Viewer.Viewport;
		Viewpoint viewpoint = Viewer.Viewpoint;
		Color4 backgroundColor = Viewer.ViewRenderer.DisplaySettings.BackgroundColor;
		if (Display.LuminanceMode)
		{
			RaytraceViewerForm form = new RaytraceViewerForm(Helios, viewport, viewpoint, backgroundColor, null, HeliosViewerSettings.RaytraceViewerHelpTopicProvider);
			form.Show();
			RaytraceViewers.Add(form);
		}
		else
		{
			new TaskDialog("Cannot Raytrace", new TaskDialogLabel("Raytrace is only available in Luminance display mode.")).Show();
		}
	}

	/// <summary>
	/// This form reads and writes the same settings file name as the calculation settings form, and
	/// settings are reloaded whether or not OK was pressed.
	/// </summary>
	private void btnRaytraceParameters_Click(object sender, EventArgs e)
	{
		if (Helios.CalculationSettings != null)
		{
			ValrefenSettingsProviderInfo settingsProvider = new ValrefenSettingsProviderInfo(Globals.CompanyNameId, Globals.ProductNameId, Globals.ProductVersion, "Settings", "CalculationSettingsForm.settings", true);
			using SettingsForm<RaytraceParameters> settingsForm = new SettingsForm<RaytraceParameters>("Raytrace Settings", Helios.CalculationSettings.Raytrace, calculatedOnly: true, automap: false, settingsProvider, HeliosViewerSettings.RaytraceSettingsHelpTopicProvider);
			if (settingsForm.ShowDialog() == DialogResult.OK)
			{
				Helios.CalculationSettings.Raytrace = settingsForm.Settings;
				Helios.SaveCalculationSettings();
			}
			Helios.LoadCalculationSettings();
		}
	}

	/// <summary>
	/// The whole control is disabled while raytracing and is enabled again by either the complete
	/// or the canceled event.
	/// </summary>
	private void Helios_RaytraceStarting()
	{
		base.Enabled = false;
	}

	private void Helios_RaytraceComplete()
	{
		base.Enabled = true;
	}

	private void Helios_RaytraceCanceled()
	{
		base.Enabled = true;
	}

	/// <summary>
	/// The sender must be the radiosity SettingsForm, or the cast throws; both flags are set on the
	/// form's settings object and the hint is shown directly, without waiting for an engine event.
	/// </summary>
	private void ResetCalculationSettings(object sender, EventArgs e)
	{
		SettingsForm<RadiosityParameters> settingsForm = (SettingsForm<RadiosityParameters>)sender;
		settingsForm.ExpandAllRows();
		settingsForm.Settings.ReloadEnvironmentRequired = true;
		settingsForm.Settings.RecalculationRequired = true;
		ShowRecalcToolTip(null, null);
	}

	/// <summary>
	/// Without a ChildForm there is nothing to anchor to, so no hint is shown. The hint does not
	/// auto-hide and stays until HideRecalcToolTip, and its maximum width equals the form's width.
	/// </summary>
	private void ShowRecalcToolTip(object sender, EventArgs e)
	{
		if (ChildForm == null)
		{
			return;
		}
		ToolTipTitleItem toolTipTitleItem = new ToolTipTitleItem();
		Font font = new Font(toolTipTitleItem.Font.FontFamily, 16f);
		SuperToolTip superToolTip = new SuperToolTip();
		toolTipTitleItem.Image = new Bitmap(SystemIcons.Warning.ToBitmap(), 24, 24);
		toolTipTitleItem.Text = "Recalculation Required!";
		toolTipTitleItem.Font = font;
		superToolTip.Items.Add(toolTipTitleItem);
		superToolTip.MaxWidth = ChildForm.Width;
		superToolTip.Padding = new Padding(0, -2, 0, -4);
		ToolTipControllerShowEventArgs toolTipControllerShowEventArgs = new ToolTipControllerShowEventArgs();
		toolTipControllerShowEventArgs.SuperTip = superToolTip;
		toolTipControllerShowEventArgs.ToolTipType = ToolTipType.SuperTip;
		toolTipControllerShowEventArgs.ToolTipLocation = ToolTipLocation.TopRight;
		toolTipControllerShowEventArgs.AutoHide = false;
		Size? size = base.Cursor?.Size;
		// Only the cursor height is subtracted from the anchor. For a form at (100, 100) sized
		// 400×300 with a 32×32 cursor, the hint point is (500, 368).
		Size size2 = size ?? new Size(0, 0);
		size2.Width = 0;
		ToolTipController.ShowHint(toolTipControllerShowEventArgs, ChildForm.Location + ChildForm.Size - size2);
		RecalcHintShown = true;
	}

	public void HideRecalcToolTip()
	{
		ToolTipController.HideHint();
		RecalcHintShown = false;
	}

	/// <summary>
	/// When the hint is shown, it is hidden and shown again so it follows the form's new position
	/// and width.
	/// </summary>
	private void RefreshRecalcToolTip(object sender, EventArgs e)
	{
		if (RecalcHintShown)
		{
			HideRecalcToolTip();
			ShowRecalcToolTip(null, null);
		}
	}
}
