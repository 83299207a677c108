using System;

namespace Valrefen.Core;
public class AreaEstimatorOptions
{
    /// <summary>
    /// When false, work is not processed in parallel.
    /// </summary>
    public bool MultiThreaded { get; }

    /// <summary>
    /// The number of threads to use when processing in parallel
    /// </summary>
    public int DegreeOfParallelism { get; }

    /// <summary>
    /// Number of ms that need to elapse before a progress notification is sent from a processing task (Default 100ms) 
    /// </summary>
    public TimeSpan ProgressUpdateInterval { get; }

    public DirectLightingCalculationOptions CalculationOptions { get; }

    public LineSurfaceIntersectorOptions IntersectorOptions { get; }


    /// <summary>
    /// Defaults to multi-threaded work with a degree of parallelism of -1 and a 100 ms progress
    /// interval; both sub-options are passed as null and so get their defaults.
    /// </summary>
    public AreaEstimatorOptions():
        this(true, -1, TimeSpan.FromMilliseconds(100), null, null)
    {
    }

    public AreaEstimatorOptions(
        bool multiThreaded,
        int degreeOfParallelism,
        TimeSpan progressUpdateInterval,
        DirectLightingCalculationOptions calculationOptions,
        LineSurfaceIntersectorOptions intersectorOptions)
    {
        MultiThreaded = multiThreaded;
        DegreeOfParallelism = degreeOfParallelism;
        ProgressUpdateInterval = progressUpdateInterval;
        // A null argument is replaced by a fresh default instance, so CalculationOptions and
        // IntersectorOptions are never null after construction.
        CalculationOptions = calculationOptions ?? new DirectLightingCalculationOptions();
        IntersectorOptions = intersectorOptions ?? new LineSurfaceIntersectorOptions();
    }
}
