/*
 * Rebinds four maximum-value textboxes in the display-options menu to the display parameters for
 * the current view mode, and sets the units they use for stored and shown values. Each call clears
 * the old bindings and resets units to degrees, then limits the light-component combo box, then
 * adds the bindings for illuminance or luminance mode. In illuminance mode, horticulture
 * environments use photosynthetic photon flux density units and other environments use illuminance
 * units. If neither mode is set, the textboxes are left unbound with degree units.
 */
using DevExpress.XtraEditors;
using Valrefen.Helios;
using Valrefen.WeatherData;
using System;
using System.Windows.Forms;
using DevExpress.XtraBars;
using DevExpress.Utils.Behaviors;
using System.Drawing.Imaging;

using Valrefen.Graphics.OpenGL;
using Valrefen.Graphics;
using System.Data.Common;
using Valrefen.Core;
using Valrefen.UI;
using Valrefen.Core.CalcPoints;


namespace Valrefen.HeliosViewer
{
    public partial class HeliosViewer : UserControl
    {
        /// <summary>
        /// Bindings are chosen from the mode and environment flags at call time, so a later change
        /// to those flags does not move the bindings until this method runs again.
        /// </summary>
        private void UpdateDataBindings()
        {
            // Clearing comes first because every call adds bindings. Without it, a second call
            // would bind the same control property twice, which WinForms rejects with an
            // ArgumentException.
            mnuDefault.Textbox.DataBindings.Clear();
            mnuInteriorMaximum.Textbox.DataBindings.Clear();
            mnuExteriorMaximum.Textbox.DataBindings.Clear();
            mnuCustomMaximum.Textbox.DataBindings.Clear();

            // Degrees is the fallback when neither mode applies, and the mode branches below
            // overwrite it. mnuDefault gets no units because it is only bound to its checkbox
            // label.
            mnuInteriorMaximum.Textbox.ValueUnits = Units.Degrees;
            mnuExteriorMaximum.Textbox.ValueUnits = Units.Degrees;
            mnuCustomMaximum.Textbox.ValueUnits = Units.Degrees;

            mnuInteriorMaximum.Textbox.DisplayUnits = Units.Degrees;
            mnuExteriorMaximum.Textbox.DisplayUnits = Units.Degrees;
            mnuCustomMaximum.Textbox.DisplayUnits = Units.Degrees;

            // The pattern match fails, and the full enum list is offered, if any link in the chain
            // up to Accuracy is null or is not a LightAbsorbedAccuracy. The direct-only flag is
            // read only after the match succeeds, so Helios is non-null by then.
            if (Helios?.CalculationSettings?.Radiosity?.LightAbsorbed?.Accuracy is Valrefen.Helios.LightAbsorbedAccuracy laa && Helios.DirectOnlyEnviornment)
                ((ValrefenToolStripComboBox)(Viewer.mnuDisplayOptions.DropDownItems[mnuLightComponent.Name])).ComboBox.ComboBox.DataSource = new[] { HR_DisplayComponent.Direct };
            else
                ((ValrefenToolStripComboBox)(Viewer.mnuDisplayOptions.DropDownItems[mnuLightComponent.Name])).ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(HR_DisplayComponent));

            // Illuminance mode is tested first, so if both mode flags are true the illuminance
            // bindings win and luminance is skipped.
            if (Display.IlluminanceMode)
            {
                // OnPropertyChanged writes each edit back to Display immediately rather than
                // waiting for validation. Each textbox binds its label checkbox to an Apply flag,
                // and only the three maximum boxes also bind a value.
                mnuDefault.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyDefaultMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyInteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyExteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyCustomMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Display, (DisplayParameters x) => x.InteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Display, (DisplayParameters x) => x.ExteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Display, (DisplayParameters x) => x.CustomMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);

                if (Helios.HorticultureEnviornment)
                {
                    mnuInteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.ValueUnits();
                    mnuExteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.ValueUnits();
                    mnuCustomMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.ValueUnits();

                    // No DisplayUnits binding is added in this branch, so a later change to
                    // Display.IlluminanceUnits does not reach these textboxes until this method
                    // runs again.
                    mnuInteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.DisplayUnits(Display.IlluminanceUnits);
                    mnuExteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.DisplayUnits(Display.IlluminanceUnits);
                    mnuCustomMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.PhotosyntheticPhotonFluxDensity.DisplayUnits(Display.IlluminanceUnits);
                }
                else
                {
                    // This binding makes the display units follow later changes to
                    // Display.IlluminanceUnits. The assignments below then set the current display
                    // units through the illuminance metric, replacing the value the binding
                    // pushed.
                    mnuInteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.DisplayUnits, Display, (DisplayParameters x) => x.IlluminanceUnits, DataSourceUpdateMode.OnPropertyChanged);
                    mnuExteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.DisplayUnits, Display, (DisplayParameters x) => x.IlluminanceUnits, DataSourceUpdateMode.OnPropertyChanged);
                    mnuCustomMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.DisplayUnits, Display, (DisplayParameters x) => x.IlluminanceUnits, DataSourceUpdateMode.OnPropertyChanged);

                    mnuInteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance.ValueUnits();
                    mnuExteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance.ValueUnits();
                    mnuCustomMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance.ValueUnits();

                    mnuInteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance.DisplayUnits(Display.IlluminanceUnits);
                    mnuExteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance.DisplayUnits(Display.IlluminanceUnits);
                    mnuCustomMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance.DisplayUnits(Display.IlluminanceUnits);
                }

            }
            else if (Display.LuminanceMode)
            {
                mnuDefault.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyDefaultMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyInteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyExteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.LabelChecked, Display, (DisplayParameters x) => x.ApplyCustomMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Display, (DisplayParameters x) => x.InteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Display, (DisplayParameters x) => x.ExteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((ValrefenNumericTextbox x) => x.Value, Display, (DisplayParameters x) => x.CustomMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);


                // Luminance uses the diffuse-luminance metric for stored units. Its display units
                // are still derived from Display.IlluminanceUnits, and they are assigned once with
                // no binding, as in the horticulture case.
                mnuInteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.LuminanceDiffuse.ValueUnits();
                mnuExteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.LuminanceDiffuse.ValueUnits();
                mnuCustomMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.LuminanceDiffuse.ValueUnits();

                mnuInteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.LuminanceDiffuse.DisplayUnits(Display.IlluminanceUnits);
                mnuExteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.LuminanceDiffuse.DisplayUnits(Display.IlluminanceUnits);
                mnuCustomMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.LuminanceDiffuse.DisplayUnits(Display.IlluminanceUnits);
            }
        }
    }
}
