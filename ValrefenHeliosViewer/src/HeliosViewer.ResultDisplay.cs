/*
 * Both helpers read the control's current Display settings: one gets a flag for a series result's
 * metric, the other converts the result's illuminance units.
 */
using Valrefen.Core;
using Valrefen.Core.CalcPoints;
using Valrefen.Helios;
using Valrefen.WeatherData;
using System.Collections.Concurrent;
using System.Windows.Forms;

namespace Valrefen.HeliosViewer;

public partial class HeliosViewer : UserControl
{
    /// <summary>
    /// Only the result's Metric reaches the decision; its other data does not affect the flag.
    /// </summary>
    private bool GetDisplayMetric(SeriesResult r) => HeliosStandalone.DisplayMetric(Display, r.Metric);

    private SeriesResult ConvertIlluminanceUnits(SeriesResult r) => r.ConvertToDisplayUnits(Display.IlluminanceUnits);
}
