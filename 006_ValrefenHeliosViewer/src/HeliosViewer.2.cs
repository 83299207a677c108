using DevExpress.XtraEditors;
using Valrefen.DocTools;
using Valrefen.Helios;
using Valrefen.Utility;
using Valrefen.WeatherData;
using Valrefen.WeatherData.UI;
using Valrefen.XtraUtility.UI;
using System;
using System.Windows.Forms;
using DevExpress.XtraBars;
using DevExpress.Utils.Behaviors;
using System.Drawing.Imaging;
using Valrefen.ProportionalModel;

using Valrefen.Graphics.OpenGL;
using Valrefen.Helios.Imaging;
using Valrefen.Graphics;
using System.Data.Common;
using Valrefen.XtraUtility.UI.PropertyEditing;
using Valrefen.Core;
using Valrefen.UI;


namespace Valrefen.HeliosViewer
{
    public partial class HeliosViewer : UserControl
    {
        /// <summary>
        /// Rebinds the default, interior, exterior and custom maximum fields to Display for the
        /// current mode. It also resets their units and rebuilds the light-component list, so it
        /// must run again after the mode or environment changes.
        /// </summary>
        private void UpdateDataBindings()
        {
            // Every binding is cleared before any is added again. WinForms rejects a second
            // binding to the same control property, and this method can run many times.
            mnuDefault.Textbox.DataBindings.Clear();
            mnuInteriorMaximum.Textbox.DataBindings.Clear();
            mnuExteriorMaximum.Textbox.DataBindings.Clear();
            mnuCustomMaximum.Textbox.DataBindings.Clear();

            // Degrees is the starting point for the units. If neither illuminance nor luminance
            // mode is on, the three fields keep Degrees and stay unbound, so nothing from an
            // earlier mode carries over.
            mnuInteriorMaximum.Textbox.ValueUnits = Units.Degrees;
            mnuExteriorMaximum.Textbox.ValueUnits = Units.Degrees;
            mnuCustomMaximum.Textbox.ValueUnits = Units.Degrees;

            mnuInteriorMaximum.Textbox.DisplayUnits = Units.Degrees;
            mnuExteriorMaximum.Textbox.DisplayUnits = Units.Degrees;
            mnuCustomMaximum.Textbox.DisplayUnits = Units.Degrees;

            // The light-component list offers only Direct when the full settings chain is present
            // and the environment is direct-only. If any link in the chain is null, the full enum
            // is offered instead.
            if (Helios?.CalculationSettings?.Radiosity?.LightAbsorbed?.Accuracy is Valrefen.Helios.LightAbsorbedAccuracy laa && Helios.DirectOnlyEnviornment)
                ((ValrefenToolStripComboBox)(Viewer.mnuDisplayOptions.DropDownItems[mnuLightComponent.Name])).ComboBox.ComboBox.DataSource = new[] { HR_DisplayComponent.Direct };
            else
                ((ValrefenToolStripComboBox)(Viewer.mnuDisplayOptions.DropDownItems[mnuLightComponent.Name])).ComboBox.ComboBox.DataSource = Enum.GetValues(typeof(HR_DisplayComponent));

            // Illuminance mode is checked first, so it takes priority if both mode flags are set.
            if (Display.IlluminanceMode)
            {
                // OnPropertyChanged pushes each edit and each checkbox toggle to Display right
                // away, not when the field is validated.
                mnuDefault.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyDefaultMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyInteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyExteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyCustomMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((x) => x.Value, Display, (x) => x.InteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((x) => x.Value, Display, (x) => x.ExteriorMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((x) => x.Value, Display, (x) => x.CustomMaximumIlluminance, DataSourceUpdateMode.OnPropertyChanged);

                // In a horticulture environment the display units are assigned once and not bound.
                // A later change to Display.IlluminanceUnits shows in these fields only after this
                // method runs again.
                if (Helios.HorticultureEnviornment)
                {
                    mnuInteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance_Horticulture.ValueUnits();
                    mnuExteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance_Horticulture.ValueUnits();
                    mnuCustomMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance_Horticulture.ValueUnits();

                    mnuInteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance_Horticulture.DisplayUnits(Display.IlluminanceUnits);
                    mnuExteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance_Horticulture.DisplayUnits(Display.IlluminanceUnits);
                    mnuCustomMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance_Horticulture.DisplayUnits(Display.IlluminanceUnits);
                }
                else
                {
                    // Outside horticulture, DisplayUnits is bound to Display.IlluminanceUnits, so
                    // a unit change shows in the fields without a rebind.
                    mnuInteriorMaximum.Textbox.DataBindings.Add((x) => x.DisplayUnits, Display, (x) => x.IlluminanceUnits, DataSourceUpdateMode.OnPropertyChanged);
                    mnuExteriorMaximum.Textbox.DataBindings.Add((x) => x.DisplayUnits, Display, (x) => x.IlluminanceUnits, DataSourceUpdateMode.OnPropertyChanged);
                    mnuCustomMaximum.Textbox.DataBindings.Add((x) => x.DisplayUnits, Display, (x) => x.IlluminanceUnits, DataSourceUpdateMode.OnPropertyChanged);

                    mnuInteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance_Lux.ValueUnits();
                    mnuExteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance_Lux.ValueUnits();
                    mnuCustomMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Illuminance_Lux.ValueUnits();

                    mnuInteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance_Lux.DisplayUnits(Display.IlluminanceUnits);
                    mnuExteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance_Lux.DisplayUnits(Display.IlluminanceUnits);
                    mnuCustomMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Illuminance_Lux.DisplayUnits(Display.IlluminanceUnits);
                }

            }
            else if (Display.LuminanceMode)
            {
                // Luminance keeps its own default, interior, exterior and custom maximum settings.
                // Switching modes swaps which set the fields edit and leaves the other set's
                // values untouched.
                mnuDefault.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyDefaultMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyInteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyExteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((x) => x.LabelChecked, Display, (x) => x.ApplyCustomMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuInteriorMaximum.Textbox.DataBindings.Add((x) => x.Value, Display, (x) => x.InteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuExteriorMaximum.Textbox.DataBindings.Add((x) => x.Value, Display, (x) => x.ExteriorMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);
                mnuCustomMaximum.Textbox.DataBindings.Add((x) => x.Value, Display, (x) => x.CustomMaximumLuminance, DataSourceUpdateMode.OnPropertyChanged);


                mnuInteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Luminance.ValueUnits();
                mnuExteriorMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Luminance.ValueUnits();
                mnuCustomMaximum.Textbox.ValueUnits = Core.CalcPoints.Metric.Luminance.ValueUnits();

                mnuInteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Luminance.DisplayUnits(Display.IlluminanceUnits);
                mnuExteriorMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Luminance.DisplayUnits(Display.IlluminanceUnits);
                mnuCustomMaximum.Textbox.DisplayUnits = Core.CalcPoints.Metric.Luminance.DisplayUnits(Display.IlluminanceUnits);
            }
        }
    }
}
