/*
 * Maps each Metric value to related facts: its daylight-metric counterpart, whether it is
 * illuminance-based, the units its values are stored in, the units to show it in, how many
 * colour-legend labels it gets, and its parent metric. Every method is a stateless switch over
 * Metric, so they can be called in any order. Values not listed fall to a default of None, false
 * or 9. DisplayUnits is the only method that takes a second input: the caller's illuminance units
 * decide the metric or imperial form of several results.
 */
using System.Runtime.CompilerServices;

namespace Valrefen.Core.CalcPoints;


public static class MetricExtensions {

    /// <summary>
    /// Gets DaylightMetric description from Metric.
    /// </summary>
    /// <param name="metric"></param>
    /// <returns></returns>
    public static DaylightMetric ToDaylightMetric(this Metric metric) {

        // Only the illuminance and climate-based daylight metrics have a counterpart. Everything
        // else returns DaylightMetric.None, including DirectIlluminance, InterreflectedIlluminance
        // and DaylightFactor, which ValueUnits still reports as a Fraction. Callers can therefore
        // test for None to decide whether a metric takes part in daylight processing.
        switch (metric) {
            case Metric.Illuminance:
                return DaylightMetric.Illuminance;
            case Metric.AverageDaylightIlluminance:
                return DaylightMetric.AverageIlluminance;
            case Metric.MinimumDaylightIlluminance:
                return DaylightMetric.MinimumIlluminance;
            case Metric.MaximumDaylightIlluminance:
                return DaylightMetric.MaximumIlluminance;
            case Metric.BasicDaylightAutonomy:
                return DaylightMetric.BasicDaylightAutonomy;
            case Metric.ContinuousDaylightAutonomy:
                return DaylightMetric.ContinuousDaylightAutonomy;
            case Metric.MinimumDaylightAutonomy:
                return DaylightMetric.MinimumDaylightAutonomy;
            case Metric.MaximumDaylightAutonomy:
                return DaylightMetric.MaximumDaylightAutonomy;
            case Metric.UsefulDaylightAutonomySupplementary:
                return DaylightMetric.UsefulDaylightAutonomySupplementary;
            case Metric.UsefulDaylightAutonomy:
                return DaylightMetric.UsefulDaylightAutonomy;
            case Metric.UsefulDaylightAutonomyExcessive:
                return DaylightMetric.UsefulDaylightAutonomyExcessive;
            case Metric.AnnualSunlightExposure:
                return DaylightMetric.AnnualSunlightExposure;
            case Metric.AnnualDaylightExposure:
                return DaylightMetric.AnnualDaylightExposure;
            default:
                return DaylightMetric.None;
        }
    }

    /// <summary>
    /// Returns if Metric is illuminance-based
    /// </summary>
    /// <param name="metric"></param>
    /// <returns></returns>
    public static bool IsIlluminance(this Metric metric) {
        // Exitance counts as illuminance-based here even though its stored units are lumens per
        // square foot. AverageDaylightIlluminance, MinimumDaylightIlluminance and
        // MaximumDaylightIlluminance are stored in footcandles but return false, because they have
        // no case in this list.
        switch (metric) {
            case Metric.Illuminance:
            case Metric.DirectIlluminance:
            case Metric.InterreflectedIlluminance:
            case Metric.VerticalIlluminance:
            case Metric.HemisphericalIlluminance:
            case Metric.SemicylindricalIlluminance:
            case Metric.SurroundIlluminance:
            case Metric.CylindricalIlluminance:
            case Metric.Exitance:
                return true;
            default:
                return false;
        }
    }


    /// <summary>
    /// Returns naturalunits for this metric
    /// </summary>
    /// <param name="metric"></param>
    /// <returns></returns>
    public static Units ValueUnits(this Metric metric) {

        // Stored units are fixed per metric and ignore the user's preferences. Area-based
        // quantities use square feet (footcandles, W/ft², µmol/s/ft²), while the luminance metrics
        // use candela per square metre. DisplayUnits gives the user-facing counterpart, so a
        // change to a metric here usually needs a matching change there.
        switch (metric) {
            case Metric.Illuminance:
            case Metric.DirectIlluminance:
            case Metric.InterreflectedIlluminance:
            case Metric.AverageDaylightIlluminance:
            case Metric.MinimumDaylightIlluminance:
            case Metric.MaximumDaylightIlluminance:
            case Metric.VerticalIlluminance:
            case Metric.HemisphericalIlluminance:
            case Metric.SemicylindricalIlluminance:
            case Metric.SurroundIlluminance:
            case Metric.CylindricalIlluminance:
                return Units.Footcandles;
            case Metric.Exitance:
                return Units.LumensPerSquareFoot;
            case Metric.LuminanceDiffuse:
            case Metric.RoadwayLuminance:
            case Metric.VeilingLuminance:
                return Units.CandelaPerSquareMeter;
            case Metric.UnifiedGlareRating:
            case Metric.GlareRating:
            case Metric.ThreshholdIncrement:
            case Metric.CylindricalIlluminanceToIlluminance:
                return Units.Unitless;
            // Daylight factor and the autonomy metrics are stored as a Fraction. DisplayUnits
            // reports the same metrics as Percent, so their stored and displayed units differ.
            case Metric.DaylightFactor:
            case Metric.BasicDaylightAutonomy:
            case Metric.ContinuousDaylightAutonomy:
            case Metric.MinimumDaylightAutonomy:
            case Metric.MaximumDaylightAutonomy:
            case Metric.UsefulDaylightAutonomySupplementary:
            case Metric.UsefulDaylightAutonomy:
            case Metric.UsefulDaylightAutonomyExcessive:
                return Units.Fraction;
            case Metric.AnnualDaylightExposure:
                return Units.FootcandleHours;
            case Metric.AnnualSunlightExposure:
                return Units.Hours;
            case Metric.MaximumIntensity:
                return Units.Candela;
            case Metric.LightingPowerDensity:
                return Units.WattsPerSquareFoot;
            // Custom metrics get Unitless rather than None, so a caller can tell them apart from
            // an unknown metric.
            case Metric.Custom:
                return Units.Unitless;
            case Metric.PhotosyntheticPhotonFluxDensity:
            case Metric.DirectPhotosyntheticPhotonFluxDensity:
            case Metric.InterreflectedPhotosyntheticPhotonFluxDensity:
                return Units.MicroMolesPerSecondPerSquareFoot;
            default:
                return Units.None;
        }
    }

    /// <summary>
    /// Returns nice unit descriptions for this metric
    /// </summary>
    /// <param name="metric"></param>
    /// <param name="illuminanceUnits">Source units of illuminance and Footcandle-hours</param>
    /// <returns></returns>
    public static Units DisplayUnits(this Metric metric, Units illuminanceUnits) {

        // Every illuminance-type metric returns illuminanceUnits unchanged, including any rounded
        // variant the caller passed. Several other cases derive a metric or imperial choice from
        // the same argument.
        switch (metric) {
            case Metric.Illuminance:
            case Metric.DirectIlluminance:
            case Metric.InterreflectedIlluminance:
            case Metric.AverageDaylightIlluminance:
            case Metric.MinimumDaylightIlluminance:
            case Metric.MaximumDaylightIlluminance:
            case Metric.VerticalIlluminance:
            case Metric.HemisphericalIlluminance:
            case Metric.SemicylindricalIlluminance:
            case Metric.SurroundIlluminance:
            case Metric.CylindricalIlluminance:
                return illuminanceUnits;
            case Metric.Exitance:
                // Comparing the unrounded form with Lux means both a plain and a rounded lux
                // setting give lumens per square metre. Any other illuminance unit, such as
                // footcandles, gives lumens per square foot.
                if (illuminanceUnits.ToUnroundedIlluminanceUnits() == Units.Lux) {
                    return Units.LumensPerSquareMeter;
                } else {
                    return Units.LumensPerSquareFoot;
                }
            case Metric.LuminanceDiffuse:
            case Metric.RoadwayLuminance:
            case Metric.VeilingLuminance:
                return Units.CandelaPerSquareMeter;
            case Metric.UnifiedGlareRating:
            case Metric.GlareRating:
            case Metric.ThreshholdIncrement:
            case Metric.CylindricalIlluminanceToIlluminance:
                return Units.Unitless;
            case Metric.DaylightFactor:
            case Metric.BasicDaylightAutonomy:
            case Metric.ContinuousDaylightAutonomy:
            case Metric.MinimumDaylightAutonomy:
            case Metric.MaximumDaylightAutonomy:
            case Metric.UsefulDaylightAutonomySupplementary:
            case Metric.UsefulDaylightAutonomy:
            case Metric.UsefulDaylightAutonomyExcessive:
                return Units.Percent;
            case Metric.AnnualDaylightExposure:
                // Two tests pick among four units. The units system chooses lux or footcandle, and
                // the "10" variant is used when illuminanceUnits already equals its own rounded
                // form. For example, metric units that equal their rounded form give
                // KiloLuxHours10, and metric units that differ from it give KiloLuxHours. Any
                // system other than Metric or Imperial yields None.
                switch (illuminanceUnits.UnitsSystem()) {
                    case UnitsSystem.Metric:
                        if (illuminanceUnits == illuminanceUnits.ToRoundedIlluminanceUnits()) {
                            return Units.KiloLuxHours10;
                        } else {
                            return Units.KiloLuxHours;
                        }
                    case UnitsSystem.Imperial:
                        if (illuminanceUnits == illuminanceUnits.ToRoundedIlluminanceUnits()) {
                            return Units.KiloFootcandleHours10;
                        } else {
                            return Units.KiloFootcandleHours;
                        }
                    default:
                        return Units.None;
                }
            // Hours has no area term, so the caller's illuminance units do not matter for sunlight
            // exposure.
            case Metric.AnnualSunlightExposure:
                return Units.Hours;
            case Metric.MaximumIntensity:
                return Units.Candela;
            case Metric.LightingPowerDensity:
                // This is the same lux test used for Exitance. A lux setting, rounded or not,
                // shows power density per square metre, and every other setting shows it per
                // square foot.
                if (illuminanceUnits.ToUnroundedIlluminanceUnits() == Units.Lux) {
                    return Units.WattsPerSquareMeter;
                } else {
                    return Units.WattsPerSquareFoot;
                }
            case Metric.Custom:
                return Units.Unitless;
            // Unlike Exitance and LightingPowerDensity, photon flux density is always shown per
            // square metre, whatever illuminanceUnits is. Its stored unit in ValueUnits is per
            // square foot.
            case Metric.PhotosyntheticPhotonFluxDensity:
            case Metric.DirectPhotosyntheticPhotonFluxDensity:
            case Metric.InterreflectedPhotosyntheticPhotonFluxDensity:
                return Units.MicroMolesPerSecondPerSquareMeter;
            default:
                return Units.None;
        }
    }

    /// <summary>
    /// Returns number of labels used in colorbar
    /// </summary>
    /// <param name="metric"></param>
    /// <returns></returns>
    public static int ColorLegendLabelCount(this Metric metric) {

        // The seven daylight autonomy metrics get 11 labels and everything else gets 9. The
        // explicit list of 9-label metrics gives the same answer as the default. DirectIlluminance
        // and InterreflectedIlluminance are not listed, but they still get 9 through the default.
        switch (metric) {
            case Metric.Illuminance:
            case Metric.AverageDaylightIlluminance:
            case Metric.MinimumDaylightIlluminance:
            case Metric.MaximumDaylightIlluminance:
            case Metric.VerticalIlluminance:
            case Metric.HemisphericalIlluminance:
            case Metric.SemicylindricalIlluminance:
            case Metric.SurroundIlluminance:
            case Metric.CylindricalIlluminance:
            case Metric.Exitance:
            case Metric.LuminanceDiffuse:
            case Metric.RoadwayLuminance:
            case Metric.VeilingLuminance:
            case Metric.UnifiedGlareRating:
            case Metric.GlareRating:
            case Metric.ThreshholdIncrement:
            case Metric.CylindricalIlluminanceToIlluminance:
            case Metric.DaylightFactor:
            case Metric.AnnualDaylightExposure:
            case Metric.AnnualSunlightExposure:
            case Metric.MaximumIntensity:
            case Metric.LightingPowerDensity:
            case Metric.PhotosyntheticPhotonFluxDensity:
            case Metric.DirectPhotosyntheticPhotonFluxDensity:
            case Metric.InterreflectedPhotosyntheticPhotonFluxDensity:
                return 9;
            // These are the same seven metrics that ValueUnits stores as a Fraction, apart from
            // DaylightFactor, which stays at 9 labels.
            case Metric.BasicDaylightAutonomy:
            case Metric.ContinuousDaylightAutonomy:
            case Metric.MinimumDaylightAutonomy:
            case Metric.MaximumDaylightAutonomy:
            case Metric.UsefulDaylightAutonomySupplementary:
            case Metric.UsefulDaylightAutonomy:
            case Metric.UsefulDaylightAutonomyExcessive:
                return 11;
            default:
                return 9;
        }
    }


    /// <summary>
    /// Returns parent metric.
    /// </summary>
    /// <param name="metric"></param>
    /// <returns></returns>
    public static Metric Parent(this Metric metric) {

        // Only the direct and interreflected components have a parent: the illuminance pair map to
        // Illuminance and the photon-flux pair map to PhotosyntheticPhotonFluxDensity. Every other
        // metric, including the two parents themselves, returns Metric.None.
        switch (metric) {
            case Metric.DirectIlluminance:
            case Metric.InterreflectedIlluminance:
                return Metric.Illuminance;
            case Metric.DirectPhotosyntheticPhotonFluxDensity:
            case Metric.InterreflectedPhotosyntheticPhotonFluxDensity:
                return Metric.PhotosyntheticPhotonFluxDensity;
            default:
                return Metric.None;
        }
    }

    /// <summary>
    /// Is a child metric.
    /// </summary>
    /// <param name="metric"></param>
    /// <returns></returns>
    public static bool IsChild(this Metric metric) {

        // This returns true for exactly the four metrics whose Parent is not None. Adding a child
        // case in one method without the other would make the two answers disagree.
        switch (metric) {
            case Metric.DirectIlluminance:
            case Metric.InterreflectedIlluminance:
                return true;

            case Metric.DirectPhotosyntheticPhotonFluxDensity:
            case Metric.InterreflectedPhotosyntheticPhotonFluxDensity:
                return true;

            default:
                return false;
        }
    }
}
