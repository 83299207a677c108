/*
 * Immutable settings object holding four values: a multi-threading flag, a degree of parallelism,
 * a minimum illuminance contribution and a progress update interval. The shorter constructors
 * chain down to the primary constructor and fill in defaults.
 */
namespace Valrefen.Core;

public class DirectLightingCalculationOptions(
    bool multiThreaded,
    int degreeOfParallelism,
    double minimumIlluminanceContribution,
    TimeSpan progressUpdateInterval)
{
    #region Constructors

    /// <summary>
    /// Defaults are multi-threaded true, parallelism -1, minimum contribution 10^-3 (0.001) and a
    /// 100 ms progress interval.
    /// </summary>
    public DirectLightingCalculationOptions() : this(true)
    {
    }

    public DirectLightingCalculationOptions(bool multiThreaded) : this(multiThreaded, -1)
    {
    }

    public DirectLightingCalculationOptions(bool multiThreaded, int degreeOfParallelism) : this(multiThreaded, degreeOfParallelism, Math.Pow(10, -3), TimeSpan.FromMilliseconds(100))
    {
    }

    #endregion //Constructors

    #region Public Properties

    public bool MultiThreaded { get; } = multiThreaded;

    public int DegreeOfParallelism { get; } = degreeOfParallelism;

    public double MinimumIlluminanceContribution { get; } = minimumIlluminanceContribution;

    public TimeSpan ProgressUpdateInterval { get; } = progressUpdateInterval;

    #endregion //Public Properties
}
