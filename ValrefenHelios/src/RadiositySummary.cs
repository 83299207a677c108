using System;
using System.ComponentModel;
using Valrefen.Core;

namespace Valrefen.Helios;

/// <summary>
/// Provides a summary of radiosity data from a particular set of calculation surfaces
/// </summary>
[TypeConverter(typeof(SerializableExpandableObjectConverter))]
public class RadiositySummary
{
    /// <summary>
    /// Builds a summary class from the provided calculation parameters collection
    /// </summary>
    /// <param name="calculation">CalculationParameters of summarized data</param>
    public RadiositySummary(CalculationParameters calculation)
    {
        // Rounds to four decimals with ties going away from zero instead of to the even digit,
        // which is the Math.Round default; for example -0.123456 becomes -0.1235.
        LightAbsorbedInterior = Math.Round(calculation.LightAbsorbedInterior, 4, MidpointRounding.AwayFromZero);
        // Uses the same rounding as the interior value so the two absorbed fractions are stored to
        // the same precision.
        LightAbsorbedExterior = Math.Round(calculation.LightAbsorbedExterior, 4, MidpointRounding.AwayFromZero);
        // Every value here is a bool, int, double or enum copied at construction, so later changes
        // to the calculation object do not show up in this summary.
        RadiosityStoppedBeforeCompletion = calculation.RadiosityStoppedBeforeCompletion;
        CalcPointsStoppedBeforeCompletion = calculation.CalcPointsStoppedBeforeCompletion;
        // The counts are copied unchanged and not checked, so a zero or negative count from the
        // calculation passes straight through.
        RadiosityStepCount = calculation.RadiosityStepCount;
        AdaptiveSubdivisionCount = calculation.AdaptiveSubdivisionCount;
        CalcPointsCount = calculation.CalcPointsCount;
        CalcValuesCount = calculation.CalcValuesCount;
        CalcValuesCalculated = calculation.CalcValuesCalculated;
        // The constructor sets both states from the calculation, so the Complete values in
        // DefaultValue apply only to designers and serializers and never to the constructor.
        ControlState = calculation.ControlState;
        ProgressState = calculation.ProgressState;
    }
    /// <summary>
    /// Gets or sets the fraction of light that is absorbed by the calculation surfaces this calc run was executed upon
    /// </summary>
    [DefaultValue(1.0d)]
    public double LightAbsorbedInterior { get; set; }
    /// <summary>
    /// Gets or sets the fraction of light that is absorbed by the calculation surfaces this calc run was executed upon
    /// </summary>
    [DefaultValue(1.0d)]
    public double LightAbsorbedExterior { get; set; }
    /// <summary>
    /// Gets or sets the boolean which indicates whether radiosity calculation was stopped before reaching completion.
    /// </summary>
    [DefaultValue(false)]
    public bool RadiosityStoppedBeforeCompletion { get; set; }
    /// <summary>
    /// Gets or sets the boolean which indicates whether calculation of calc points within each calc surface was stopped before reaching completion.
    /// </summary>
    [DefaultValue(false)]
    public bool CalcPointsStoppedBeforeCompletion { get; set; }
    /// <summary>
    /// Gets or sets the count of radiosity repetitions in a radiosity calculation.
    /// </summary>
    [DefaultValue(0)]
    public int RadiosityStepCount { get; set; }
    /// <summary>
    /// Gets or sets the count of adaptive subdivisions that occurred during the radiosity calculation.
    /// </summary>
    [DefaultValue(0)]
    public int AdaptiveSubdivisionCount { get; set; }
    /// <summary>
    /// Gets or sets the count of valid calculation points.
    /// </summary>
    [DefaultValue(0)]
    public int CalcPointsCount { get; set; }
    /// <summary>
    /// Gets or sets the count of calculated values to track how much data calculation has been completed.
    /// </summary>
    [DefaultValue(0)]
    public int CalcValuesCount { get; set; }
    /// <summary>
    /// Gets or sets the count of calculated values to track how much data calculation has been completed.
    /// </summary>
    [DefaultValue(0)]
    public int CalcValuesCalculated { get; set; }
    /// <summary>
    /// Gets or sets a CalculationControlState enum value indicating whether the calculation is in the process of running or is completed.
    /// </summary>
    [DefaultValue(CalculationControlState.Complete)]
    public CalculationControlState ControlState { get; set; }
    /// <summary>
    /// Gets or sets a CalculationProgressState enum value indicating whether the calculation is incomplete, is in the process of running, or is completed.
    /// </summary>
    [DefaultValue(CalculationProgressState.Complete)]
    public CalculationProgressState ProgressState { get; set; }
    /// <summary>
    /// Returns null; no summary string is produced
    /// </summary>
    public override string ToString()
    {
        return null;
    }
}
