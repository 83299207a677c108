using Valrefen.Core;
using Valrefen.Helios;
using Valrefen.Licensing;
using Valrefen.UI;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Net.Http;
using System.Runtime.Versioning;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer;

public partial class HeliosViewer : System.Windows.Forms.UserControl
{
    private void AddDataBindings()
    {
        btnColorMode.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.FalseColor), DataSourceUpdateMode.OnPropertyChanged);
        mnuPseudocolor.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.Pseudocolor), DataSourceUpdateMode.OnPropertyChanged);
        mnuGrayscale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.Grayscale), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowLinearScale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowLinearScale), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowLinearScale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Enabled), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowScaleEnabled), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowLinearScale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, string>>)(x => x.ToolTipText), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, string>>)(x => x.ShowScaleToolTip), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowPowerLawScale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowPowerLawScale), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowPowerLawScale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Enabled), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowScaleEnabled), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowPowerLawScale.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, string>>)(x => x.ToolTipText), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, string>>)(x => x.ShowScaleToolTip), DataSourceUpdateMode.OnPropertyChanged);
        btnMeshOverlay.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.MeshOverlayEnabled), DataSourceUpdateMode.OnPropertyChanged);
        mnuDefaultMesh.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.DefaultMeshOverlay), DataSourceUpdateMode.OnPropertyChanged);
        mnuFalseColorMesh.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.FalseColorMeshOverlay), DataSourceUpdateMode.OnPropertyChanged);
        mnuPatchElementMesh.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.PatchElementMeshOverlay), DataSourceUpdateMode.OnPropertyChanged);
        mnuIlluminance.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.IlluminanceMode), DataSourceUpdateMode.OnPropertyChanged);
        mnuLuminance.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.LuminanceMode), DataSourceUpdateMode.OnPropertyChanged);
        mnuIlluminance.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, string>>)(x => x.Text), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, string>>)(x => x.IlluminanceText), DataSourceUpdateMode.OnPropertyChanged);
        mnuLuminance.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, string>>)(x => x.Text), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, string>>)(x => x.LuminanceText), DataSourceUpdateMode.OnPropertyChanged);
        Array enumeratedModes = Enum.GetValues(typeof(HR_DisplayMode));
        Array.Sort(Enum.GetNames(typeof(HR_DisplayMode)), enumeratedModes);
        mnuDisplayMode.ComboBox.ComboBox.DataSource = enumeratedModes;
        mnuDisplayMode.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, HR_DisplayMode>>)(x => x.Mode), DataSourceUpdateMode.OnPropertyChanged);
        mnuLightComponent.ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(HR_DisplayComponent));
        mnuLightComponent.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, HR_DisplayComponent>>)(x => x.Exitance), DataSourceUpdateMode.OnPropertyChanged);
        mnuEnvironment.ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(HR_DisplayEnvironment));
        mnuEnvironment.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, HR_DisplayEnvironment>>)(x => x.Environment), DataSourceUpdateMode.OnPropertyChanged);
        mnuLuminousBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.LuminousBox), DataSourceUpdateMode.OnPropertyChanged);
        mnuDaylightDirection.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.TransitionSurfaceOrientaionVectors), DataSourceUpdateMode.OnPropertyChanged);
        mnuDaylightMeters.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.AnnualDaylightMeters), DataSourceUpdateMode.OnPropertyChanged);
        mnuExposure.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, double>>)(x => x.Value), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, double>>)(x => x.Exposure), DataSourceUpdateMode.OnPropertyChanged);
        mnuGamma.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, double>>)(x => x.Value), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, double>>)(x => x.Gamma), DataSourceUpdateMode.OnPropertyChanged);
        mnuExposure.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, bool>>)(x => x.Enabled), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ExposureEnabled), DataSourceUpdateMode.OnPropertyChanged);
        mnuGamma.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, bool>>)(x => x.Enabled), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.GammaEnabled), DataSourceUpdateMode.OnPropertyChanged);
        mnuColorTemperatureMode.ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(ColorTemperatureMode));
        mnuColorTemperatureMode.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, ColorTemperatureMode>>)(x => x.ColorTemperatureMode), DataSourceUpdateMode.OnPropertyChanged);
        mnuColorTemperature.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, double>>)(x => x.Value), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, double>>)(x => x.ColorTemperature), DataSourceUpdateMode.OnPropertyChanged);
        mnuColorTemperature.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, bool>>)(x => x.ReadOnly), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ColorTemperatureReadOnly), DataSourceUpdateMode.OnPropertyChanged);
        mnuIlluminanceUnits.ComboBox.ComboBox.DataSource = new Units[2]
        {
            Units.Lux,
            Units.Footcandles
        };
        mnuIlluminanceUnits.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, Units>>)(x => x.IlluminanceUnits), DataSourceUpdateMode.OnPropertyChanged);
        btnCalculationPoints.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.CalcPoints), DataSourceUpdateMode.OnPropertyChanged);
        mnuCalcPointsMetric.ComboBox.ComboBox.DataSource = (from x in ((IEnumerable)Enum.GetValues(typeof(Core.CalcPoints.Metric))).Cast<Core.CalcPoints.Metric>()
                                                            where (int)x != 0
                                                            select x).ToArray();
        mnuCalcPointsMetric.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, Core.CalcPoints.Metric>>)(x => x.CalcPointsMetric), DataSourceUpdateMode.OnPropertyChanged);
        mnuCalcPointsPrecision.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, double>>)(x => x.Value), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, int>>)(x => x.CalcPointsPrecision), DataSourceUpdateMode.OnPropertyChanged);
        mnuCalcPointsPrecisionMode.ComboBox.ComboBox.DataSource = (from x in ((IEnumerable)Enum.GetValues(typeof(DisplayPrecisionMode))).Cast<DisplayPrecisionMode>()
                                                                   where x != 0
                                                                   select x).ToArray();
        mnuCalcPointsPrecisionMode.ComboBox.ComboBox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenComboBox, object>>)(x => x.SelectedItem), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, DisplayPrecisionMode>>)(x => x.CalcPointsPrecisionMode), DataSourceUpdateMode.OnPropertyChanged);
        mnuCalcPointsSizeFactor.Textbox.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenNumericTextbox, double>>)(x => x.Value), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, double>>)(x => x.CalcPointsSizeFactor), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowMetric.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowMetric), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowMarkPoints.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowMarkPoints), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowMeterIndicators.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowMeterIndicators), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowIsolines.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowIsolines), DataSourceUpdateMode.OnPropertyChanged);
        mnuShowSpatialMaps.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripMenuItem, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowSpatialMaps), DataSourceUpdateMode.OnPropertyChanged);
        btnContours.DataBindings.Add((System.Linq.Expressions.Expression<Func<ValrefenToolStripSplitButton, bool>>)(x => x.Checked), (object)Display, (System.Linq.Expressions.Expression<Func<DisplayParameters, bool>>)(x => x.ShowContours), DataSourceUpdateMode.OnPropertyChanged);
        UpdateDataBindings();
    }
}
