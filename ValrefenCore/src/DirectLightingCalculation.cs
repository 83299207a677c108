using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading;
using System.Threading.Tasks;
using Valrefen.Core.CalcPoints;
using Valrefen.Core.Extensions;
using Valrefen.Core.Photometry;
using static Valrefen.Core.ValrefenProfiler;

namespace Valrefen.Core
{
    /// <summary>
    /// Holds the inputs, options and results of a direct lighting run and computes illuminance,
    /// maximum intensity and glare values at calculation points. The With methods never change the
    /// instance; each returns a shallow copy and clears any cached count or intersector that
    /// depends on the replaced input. Calculate and Calculate0, by contrast, change this instance
    /// in place: they reset the counters, rebuild the intersector, fill the results, set the status
    /// and return this same object.
    /// </summary>
    public class DirectLightingCalculation
    {
        /// <summary>
        /// Order in which CalculateSeries handles a series' metric flags; flags not in this list
        /// are never calculated. MaximumIntensity comes first because its pass also yields a
        /// DirectIlluminance result, which makes the later DirectIlluminance step a skip.
        /// GlareRating comes after both because it reads the DirectIlluminance result produced
        /// earlier.
        /// </summary>
        private static readonly ImmutableArray<CalcPoints.Metric> MetricCalculationOrder = ImmutableArray.Create(CalcPoints.Metric.MaximumIntensity, CalcPoints.Metric.DirectIlluminance, CalcPoints.Metric.GlareRating, CalcPoints.Metric.RoadwayLuminance);

        /// <summary>
        /// Each serialized field uses the name of its public property as its data member name.
        /// </summary>
        [DataMember(Name = nameof(CalculationId))] private string _CalculationId;
        [DataMember(Name = nameof(Luminaires))] private ImmutableArray<LuminaireInstance> _Luminaires;
        [DataMember(Name = nameof(CalcPointsDefinitions))] private CalcPoints.DefinitionGroup _CalcPointsDefinitions;
        [DataMember(Name = nameof(CalcPointsSeries))] private CalcPoints.SeriesGroup _CalcPointsSeries;
        [DataMember(Name = nameof(CalcPointsResults))] private CalcPoints.ResultGroup _CalcPointsResults;
        [DataMember(Name = nameof(Geometry))] private ImmutableArray<ISurfaceGeometry> _Geometry;
        [DataMember(Name = nameof(Materials))] private ImmutableDictionary<string, SurfaceMaterial> _Materials;
        [DataMember(Name = nameof(Options))] private DirectLightingCalculationOptions _Options;
        [DataMember(Name = nameof(IntersectorOptions))] private LineSurfaceIntersectorOptions _IntersectorOptions;
        
        /// <summary>
        /// Built lazily by the Intersector property and set to null whenever geometry or
        /// intersector options change, so the next use rebuilds it from current inputs.
        /// </summary>
        private LineSurfaceIntersector? _Intersector;
        /// <summary>
        /// Cached counts, where null means not yet computed; each With method clears the counts
        /// derived from the input it replaces.
        /// </summary>
        private int? _SourcesCount;
        private int? _CalculationPointsCount;
        private int? _CalculationValuesCount;
        private int? _SurfacesCount;
        /// <summary>
        /// Run state; _CalculationValuesCalculated is updated from parallel workers through
        /// Interlocked in UpdateProgress.
        /// </summary>
        private Status _CalculationStatus;
        private int _CalculationValuesCalculated;

        /// <summary>
        /// Both are set per run: Progress from the Calculate argument, Cancellation as a fresh
        /// source before any values are computed.
        /// </summary>
        private IProgress<int>? Progress;
        private CancellationTokenSource? Cancellation;

        /// <summary>
        /// Passes null for geometry, materials and options, so the main constructor supplies an
        /// empty scene, no materials and default options.
        /// </summary>
        public DirectLightingCalculation(string calculationId, IEnumerable<LuminaireInstance> luminaires, CalcPoints.DefinitionGroup calcPointsDefinitions, CalcPoints.SeriesGroup calcPointsSeries) : this(calculationId, luminaires, calcPointsDefinitions, calcPointsSeries, null, null, null, null) { }

        public DirectLightingCalculation(string? calculationId, IEnumerable<LuminaireInstance> luminaires, CalcPoints.DefinitionGroup calcPointsDefinitions, CalcPoints.SeriesGroup calcPointsSeries, IEnumerable<ISurfaceGeometry>? geometry, IEnumerable<SurfaceMaterial>? materials, DirectLightingCalculationOptions? options, LineSurfaceIntersectorOptions? intersectorOptions)
        {
            // A null id gets a new GUID string, so every calculation has a non-null id.
            _CalculationId = calculationId ?? Guid.NewGuid().ToString();
            _Luminaires = luminaires.ToImmutableArray();
            _CalcPointsDefinitions = calcPointsDefinitions;
            _CalcPointsSeries = calcPointsSeries;
            _Geometry = geometry.EmptyIfNullValrefen().ToImmutableArray();
            // ToImmutableDictionary throws on duplicate keys, so DistinctBy first keeps only the
            // first material for each Id; later materials with the same Id are dropped.
            _Materials = materials.EmptyIfNullValrefen().DistinctBy(m => m.Id).ToImmutableDictionary(m => m.Id, m => m);
            _Options = options ?? new DirectLightingCalculationOptions();
            _IntersectorOptions = intersectorOptions ?? new LineSurfaceIntersectorOptions();
        }

        /// <summary>
        /// MemberwiseClone copies every field, so the copy shares the Stopwatch, the progress lock,
        /// Progress and Cancellation with the original; only the fields the action assigns differ.
        /// </summary>
        private DirectLightingCalculation ShallowCopyWith(Action<DirectLightingCalculation> action)
        {
            var copy = (DirectLightingCalculation)MemberwiseClone();
            action(copy);
            return copy;
        }

        // Inputs

        public string CalculationId => _CalculationId;
        /// <summary>
        /// No cached value depends on the id, so nothing is cleared.
        /// </summary>
        public DirectLightingCalculation WithCalculationId(string value) => ShallowCopyWith(copy => copy._CalculationId = value);

        public ImmutableArray<LuminaireInstance> Luminaires => _Luminaires;

        /// <summary>
        /// Clears the cached source count because SourcesCount sums sources over these luminaires.
        /// </summary>
        public DirectLightingCalculation WithLuminaires(ImmutableArray<LuminaireInstance> value)
        {
            return ShallowCopyWith(copy =>
            {
                copy._Luminaires = value;
                copy._SourcesCount = null;
            });
        }

        public CalcPoints.DefinitionGroup CalcPointsDefinitions => _CalcPointsDefinitions;
        /// <summary>
        /// Point and value counts both sum over series, so both are cleared when the definitions
        /// change.
        /// </summary>
        public DirectLightingCalculation WithCalcPointsDefinitions(CalcPoints.DefinitionGroup value) => ShallowCopyWith(copy =>
        {
            copy._CalcPointsDefinitions = value;
            copy._CalculationPointsCount = null;
            copy._CalculationValuesCount = null;
        });

        public CalcPoints.SeriesGroup CalcPointsSeries => _CalcPointsSeries;
        /// <summary>
        /// Same invalidation as WithCalcPointsDefinitions, since both counts are built from
        /// CalcPointsSeries.
        /// </summary>
        public DirectLightingCalculation WithCalcPointsSeries(CalcPoints.SeriesGroup value) => ShallowCopyWith(copy =>
        {
            copy._CalcPointsSeries = value;
            copy._CalculationPointsCount = null;
            copy._CalculationValuesCount = null;
        });
        
        // Outputs

        public CalcPoints.ResultGroup CalcPointsResults => _CalcPointsResults;
        /// <summary>
        /// Replaces stored results without running anything; a later Calculate overwrites them.
        /// </summary>
        public DirectLightingCalculation WithCalcPointsResults(CalcPoints.ResultGroup value) => ShallowCopyWith(copy => copy._CalcPointsResults = value);
            
        // Calculated

        public ImmutableArray<ISurfaceGeometry> Geometry => _Geometry;

        /// <summary>
        /// The intersector and surface count are both built from geometry, so both are cleared.
        /// </summary>
        public DirectLightingCalculation WithGeometry(ImmutableArray<ISurfaceGeometry> value)
        {
            return ShallowCopyWith(copy =>
            {
                copy._Geometry = value;
                copy._Intersector = null;
                copy._SurfacesCount = null;
            });
        }

        public ImmutableDictionary<string, SurfaceMaterial> Materials => _Materials;
        /// <summary>
        /// Materials are looked up per surface on every occlusion test, so nothing cached needs
        /// clearing.
        /// </summary>
        public DirectLightingCalculation WithMaterials(ImmutableDictionary<string, SurfaceMaterial> value) => ShallowCopyWith(copy => copy._Materials = value);

        public DirectLightingCalculationOptions Options => _Options;
        public DirectLightingCalculation WithOptions(DirectLightingCalculationOptions value) => ShallowCopyWith(copy => copy._Options = value);

        public LineSurfaceIntersectorOptions IntersectorOptions => _IntersectorOptions;
        /// <summary>
        /// The intersector is built with these options, so it is cleared to be rebuilt on next use.
        /// </summary>
        public DirectLightingCalculation WithIntersectorOptions(LineSurfaceIntersectorOptions value) => ShallowCopyWith(copy =>
        {
            copy._IntersectorOptions = value;
            copy._Intersector = null;
        });

        // Derived

        public LineSurfaceIntersector Intersector { get => _Intersector ??= new LineSurfaceIntersector(Geometry, IntersectorOptions); }

        /// <summary>
        /// Example: three luminaires whose definitions hold two sources each give 3 × 2 = 6.
        /// </summary>
        public int SourcesCount => _SourcesCount ??= Luminaires.Sum(l => l.Definition.Sources.Count());
        public int CalculationPointsCount => _CalculationPointsCount ??= CalcPointsSeries.Series.Sum(series => series.CalcPointsCount);
        /// <summary>
        /// Counts one value per point for each metric flag set. Example: a series of 100 points
        /// with DirectIlluminance and MaximumIntensity set adds 100 × 2 = 200.
        /// </summary>
        public int CalculationValuesCount => _CalculationValuesCount ??= CalcPointsSeries.Series.Sum(series => series.CalcPointsCount * series.Metrics.GetEnumFlags().Count());
        public int SurfacesCount => _SurfacesCount ??= Geometry.Sum(g => g.Surfaces.Count());

        // Observed

        public Status CalculationStatus => _CalculationStatus;
        /// <summary>
        /// Running total of values produced in the current run, reset to zero by
        /// InitializeCalculation.
        /// </summary>
        public int CalculationValuesCalculated => _CalculationValuesCalculated;

        /// <summary>
        /// Restarted at the start of each run and stopped on completion, cancellation or error, so
        /// Duration can be read while a run is still in progress.
        /// </summary>
        private readonly Stopwatch Watch = new Stopwatch();
        public TimeSpan Duration => Watch.Elapsed;
        /// <summary>
        /// Serializes progress reports from parallel workers; Reported holds the stopwatch time of
        /// the last report and drives the throttling in ReportProgress.
        /// </summary>
        private readonly object ReportingProgressThreadLock = new object();
        private TimeSpan Reported = TimeSpan.FromMilliseconds(0);

        // Actions

        public void Cancel()
        {
            // Does nothing before the first run, since Cancellation is created only when
            // calculating. A cancelled token makes the enumeration in CalculateValues throw
            // OperationCanceledException, which the run turns into Status.Cancelled.
            Cancellation?.Cancel();
        }

        public Task<DirectLightingCalculation> Calculate()
        {
            // Runs without progress reporting.
            return Calculate(null);
        }

        /// <summary>
        /// Returns this instance, changed in place rather than copied. Cancellation ends normally
        /// with Status.Cancelled; any other exception sets Status.Error and is rethrown wrapped by
        /// ErrorCalculation, so the returned task faults.
        /// </summary>
        public async Task<DirectLightingCalculation> Calculate(IProgress<int>? progress)
        {
            try
            {
                // Assigned before the run starts so the forced reports in CalculateInternal reach
                // the caller.
                Progress = progress;
                InitializeCalculation();
                // The work runs on the thread pool through CalculationTask; FinalizeCalculation is
                // reached only if it finishes without throwing.
                await CalculationTask();
                FinalizeCalculation();
            }
            catch (OperationCanceledException)
            {
                CancelCalculation();
            }
            catch(Exception e)
            {
                ErrorCalculation(e);
            }
            return this;
        }

        public DirectLightingCalculation Calculate0()
        {
            // Synchronous form without progress reporting.
            return Calculate0(null);
        }

        /// <summary>
        /// Does the same steps as the async Calculate but runs them inline on the calling thread,
        /// with the same status handling and the same rethrow on error.
        /// </summary>
        public DirectLightingCalculation Calculate0(IProgress<int>? progress)
        {
            try
            {
                Progress = progress;
                InitializeCalculation();
                _CalculationStatus = Status.Calculating;
                // Must exist before CalculateCalcPoints, because CalculateValues reads
                // Cancellation.Token with a null-forgiving operator.
                Cancellation = new CancellationTokenSource();
                ReportProgress(true);
                // Rebuilt from the current Geometry each run rather than reusing a cached
                // intersector.
                _Intersector = new LineSurfaceIntersector(Geometry, IntersectorOptions);
                _CalcPointsResults = CalculateCalcPoints(CalcPointsDefinitions, CalcPointsSeries);
                ReportProgress(true);
                FinalizeCalculation();
            }
            catch (OperationCanceledException)
            {
                CancelCalculation();
            }
            catch (Exception e)
            {
                ErrorCalculation(e);
            }
            return this;
        }

        /// <summary>
        /// Zeroes the value counter and restarts the stopwatch so progress and Duration describe
        /// only this run.
        /// </summary>
        private void InitializeCalculation()
        {
            _CalculationStatus = Status.Initializing;
            _CalculationValuesCalculated = 0;
            Watch.Restart();
        }

        private async Task<bool> CalculationTask()
        {
            _CalculationStatus = Status.Calculating;
            // A fresh source per run, so an earlier Cancel does not carry over into a new run.
            Cancellation = new CancellationTokenSource();
            // The token passed to Task.Run only stops the task from starting if it is already
            // cancelled; cancellation during the work is noticed in CalculateValues.
            return await Task.Run(CalculateInternal, Cancellation.Token);
        }

        private bool CalculateInternal()
        {
            // Forced reports at start and end mean a progress listener always sees the starting
            // count and the final total, whatever the throttle interval.
            ReportProgress(true);
            _Intersector = new LineSurfaceIntersector(Geometry, IntersectorOptions);
            // Sets the results directly on this instance; the bool return only gives the task a
            // value.
            _CalcPointsResults = CalculateCalcPoints(CalcPointsDefinitions, CalcPointsSeries);
            ReportProgress(true);
            return true;
        }

        private void FinalizeCalculation()
        {
            // Stops the stopwatch before the status changes, so Duration no longer grows once
            // Complete is seen.
            Watch.Stop();
            _CalculationStatus = Status.Complete;
        }

        private void CancelCalculation()
        {
            Watch.Stop();
            _CalculationStatus = Status.Cancelled;
        }

        private void ErrorCalculation(Exception e)
        {
            Watch.Stop();
            _CalculationStatus = Status.Error;
            // The status is set before throwing so observers can see Error; the original exception
            // is kept as the inner exception.
            throw new Exception("Could not complete calculation.", e);
        }

        private void UpdateProgress(int valuesCalculated)
        {
            // Interlocked because PLINQ workers call this at the same time for different points.
            Interlocked.Add(ref _CalculationValuesCalculated, valuesCalculated);
            ReportProgress();
        }

        private void ReportProgress(bool forceUpdate = false)
        {
            // With no listener, the lock and the time check are skipped entirely.
            if (Progress == null)
                return;
            lock (ReportingProgressThreadLock)
            {
                // Throttle: a report goes out only when forced or when more than
                // ProgressUpdateInterval has passed since the last one. Example with a 100 ms
                // interval and Reported at 0: calls at 30 and 80 ms are skipped, a call at 120 ms
                // reports and sets Reported to 120 ms.
                if (forceUpdate || (Watch.Elapsed - Reported) > Options.ProgressUpdateInterval)
                {
                    // Reports the running total, not the increment.
                    Progress.Report(CalculationValuesCalculated);
                    Reported = Watch.Elapsed;
                }
            }
        }

        /// <summary>
        /// Calculates a set of calculation point metrics
        /// </summary>
        /// <returns>Calculation result</returns>
        private CalcPoints.ResultGroup CalculateCalcPoints(CalcPoints.DefinitionGroup? definitions, CalcPoints.SeriesGroup? series)
        {
            // A missing definition group or series group gives an empty result group instead of an
            // exception.
            if (definitions == null)
                return new CalcPoints.ResultGroup();
            if (series == null)
                return new CalcPoints.ResultGroup();

            // Calculation
            var definitionSeries = series.Series.ToLookup(g => g.DefinitionId);
            // The lookup groups series by DefinitionId, and a definition with no series gets an
            // empty sequence. Series whose DefinitionId matches no definition are never
            // calculated.
            var results = definitions.Definitions.SelectMany(d => CalculateDefinition(d, definitionSeries[d.Id])).ToImmutableArray();
            
            // Finalize
            var calculated = DateTime.UtcNow;
            // One UTC timestamp is taken after all values are computed and stamped on every
            // result, together with this calculation's id.
            return new CalcPoints.ResultGroup(results.ToImmutableArray().Select(r => UpdateResult(r, calculated)).ToImmutableArray());
        }

        private CalcPoints.SeriesResult UpdateResult(SeriesResult result, DateTime calculated)
        {
            return result.WithCalculationId(CalculationId).WithCalculatedUniversal(calculated);
        }

        private ImmutableArray<CalcPoints.SeriesResult> CalculateDefinition(CalcPoints.Definition definition, IEnumerable<CalcPoints.Series> definitionSeries)
        {
            // Each series of a definition is calculated with that definition's shared
            // CalculationParameters.
            return definitionSeries.SelectMany(series => CalculateSeries(series, definition.CalculationParameters)).ToImmutableArray();
        }

        private ImmutableArray<CalcPoints.SeriesResult> CalculateSeries(CalcPoints.Series series, ImmutableDictionary<CalcPoints.CalculationParameter, string> parameters)
        {
            // Folds over the ordered metrics that are set, keeping earlier results. Example with
            // DirectIlluminance, MaximumIntensity and GlareRating set: the MaximumIntensity step
            // adds a DirectIlluminance and a MaximumIntensity result, the DirectIlluminance step
            // is skipped because one already exists, and GlareRating then finds that illuminance
            // result.
            return MetricCalculationOrder.Where(metric => series.Metrics.HasFlag(metric)).Aggregate(ImmutableArray<CalcPoints.SeriesResult>.Empty, (results, metric) =>
            {
                if (results.Any(r => r.Metric == metric))
                    return results;
                // Results gathered so far are passed on so dependent metrics can read them.
                return results.AddRange(CalculateSeriesMetric(series, metric, parameters, results));
            });
        }

        private ImmutableArray<CalcPoints.SeriesResult> CalculateSeriesMetric(CalcPoints.Series series, CalcPoints.Metric metric, IReadOnlyDictionary<CalcPoints.CalculationParameter, string> parameters, IReadOnlyList<CalcPoints.SeriesResult> previousResults)
        {
            switch (metric)
            {
                case CalcPoints.Metric.DirectIlluminance:
                    return CalculateIlluminance(series);
                case CalcPoints.Metric.MaximumIntensity:
                    // Returns two results, DirectIlluminance and MaximumIntensity, computed in one
                    // pass.
                    return CalculateIlluminanceAndMaxIntensity(series);
                case CalcPoints.Metric.GlareRating:
                {
                    // First throws if no DirectIlluminance result exists yet, which happens when
                    // neither DirectIlluminance nor MaximumIntensity is set on the series; the run
                    // then ends in Status.Error.
                    var illuminance = previousResults.First(result => result.Metric == CalcPoints.Metric.DirectIlluminance);
                    var reflectance = Convert.ToDouble(parameters[CalcPoints.CalculationParameter.GlareRatingReflectance]);
                    return CalculateGlareRating(series, illuminance, reflectance);
                }
                case CalcPoints.Metric.InterreflectedIlluminance:
                case CalcPoints.Metric.Exitance:
                case CalcPoints.Metric.UnifiedGlareRating:
                case CalcPoints.Metric.RoadwayLuminance:
                case CalcPoints.Metric.LuminanceDiffuse:
                case CalcPoints.Metric.VeilingLuminance:
                case CalcPoints.Metric.ThreshholdIncrement:
                case CalcPoints.Metric.VerticalIlluminance:
                case CalcPoints.Metric.SemicylindricalIlluminance:
                case CalcPoints.Metric.HemisphericalIlluminance:
                case CalcPoints.Metric.SurroundIlluminance:
                case CalcPoints.Metric.DaylightFactor:
                case CalcPoints.Metric.AverageDaylightIlluminance:
                case CalcPoints.Metric.MinimumDaylightIlluminance:
                case CalcPoints.Metric.MaximumDaylightIlluminance:
                case CalcPoints.Metric.BasicDaylightAutonomy:
                case CalcPoints.Metric.ContinuousDaylightAutonomy:
                case CalcPoints.Metric.MinimumDaylightAutonomy:
                case CalcPoints.Metric.MaximumDaylightAutonomy:
                case CalcPoints.Metric.UsefulDaylightAutonomySupplementary:
                case CalcPoints.Metric.UsefulDaylightAutonomy:
                case CalcPoints.Metric.UsefulDaylightAutonomyExcessive:
                case CalcPoints.Metric.AnnualDaylightExposure:
                case CalcPoints.Metric.AnnualSunlightExposure:
                default:
                    // Every other metric, including the ones listed, throws; the exception ends
                    // the run through ErrorCalculation.
                    throw new ArgumentOutOfRangeException(nameof(metric), metric, null);
            }
        }
        
        private SeriesResult CalculateResult(CalcPoints.Metric metric, string resultId, CalcPoints.Series series, Func<int, double> calculator)
        {
            // Wraps the values of one metric for a series; the calculator runs when the
            // SeriesResult consumes the lazy sequence.
            return new SeriesResult(CalculateValues(series, calculator), resultId, series.Id, series.DefinitionId, metric);
        }

        private IEnumerable<SeriesResult> CalculateResult((CalcPoints.Metric, CalcPoints.Metric) metrics, CalcPoints.Series series, string resultId, Func<int, (double, double)> calculator)
        {
            // ToList runs the calculator once per point, so both results below share one pass
            // instead of repeating it.
            var values = CalculateValues(series, calculator).ToList();
            // Both results carry the same resultId and differ only by metric and by the tuple
            // element they take.
            yield return new SeriesResult(values.Select(v => v.Item1), resultId, series.Id, series.DefinitionId, metrics.Item1);
            yield return new SeriesResult(values.Select(v => v.Item2), resultId, series.Id, series.DefinitionId, metrics.Item2);
        }

        private IEnumerable<SeriesResult> CalculateResult(IReadOnlyCollection<CalcPoints.Metric> metrics, CalcPoints.Series series, string resultId, Func<int, double[]> calculator)
        {
            var values = CalculateValues(series, calculator).ToList();
            // The i-th metric's values are the i-th element of each point's array, so every array
            // must have at least metrics.Count entries.
            var metricValues = Enumerable.Range(0, metrics.Count).Select(i => values.Select(v => v[i])).ToList();
            return metrics.Select((metric, i) => new SeriesResult(metricValues[i], resultId, series.Id, series.DefinitionId, metric));
        }

        private IEnumerable<T> CalculateValues<T>(CalcPoints.Series series, Func<int, T> calculator)
        {
            // Values are produced lazily, one calculator call per index in 0..CalcPointsCount-1,
            // only when the sequence is enumerated.
            var indexes = Enumerable.Range(0, series.CalcPointsCount);
            if (Options.MultiThreaded)
            {
                // AsOrdered keeps output in index order so value k lines up with point k; the
                // token stops enumeration when Cancel is called.
                var values = indexes.AsParallel().AsOrdered().WithCancellation(Cancellation!.Token);
                // A degree of zero or less leaves PLINQ's default parallelism in place.
                if (Options.DegreeOfParallelism > 0)
                    values = values.WithDegreeOfParallelism(Options.DegreeOfParallelism);
                return values.Select(calculator);
            }
            else
                return indexes.WithCancellation(Cancellation!.Token).Select(calculator);
        }

        /// <summary>
        /// Multiplies the factors of every surface crossed by the source-to-point segment. Example:
        /// crossing transparent surfaces with transmittance 0.8 and 0.5 gives 1 × 0.8 × 0.5 = 0.4.
        /// </summary>
        private double CalculateOcclusionFactor(LineSegment3 line)
        {
            var factor = 1.0;
            foreach (var intersection in Intersector.SurfacesIntersectingLine(line, LineSegment3.LineMode.Segment))
            {
                factor *= CalculateOcclusionFactor(line, intersection.Geometry);
                // Once fully blocked, later surfaces cannot change the product, so the remaining
                // intersections are skipped.
                if (factor == 0)
                    return factor;
            }
            return factor;
        }

        private double CalculateOcclusionFactor(LineSegment3 line, Surface3 surface)
        {
            // A null material id resolves to DefaultMaterial, and DefaultMaterial is also the
            // fallback given for ids missing from Materials.
            var material = GetSurfaceMaterial(surface.MaterialId);
            if (material == null)
                return 1;
            switch (material.SurfaceType)
            {
                case SurfaceType.Opaque:
                {
                    // Blocks fully when the segment direction makes an angle of 90° or less with
                    // the surface normal and passes light otherwise, so an opaque surface occludes
                    // from one side only.
                    var directionCosine = Vector3.AngleCosine(line.Direction, surface.Boundary.UnitNormal);
                    return directionCosine >= 0 ? 0 : 1;
                }
                case SurfaceType.Translucent:
                {
                    // Zero or negative transmittance blocks fully; otherwise the factor scales
                    // with the absolute direction cosine divided by π. Example: transmittance 0.5
                    // hit head-on (|cos| = 1) gives 0.5 / π ≈ 0.159.
                    if (material.SurfaceColor.Transmittance <= 0)
                        return 0;
                    var directionCosine = Vector3.AngleCosine(line.Direction, surface.Boundary.UnitNormal);
                    return material.SurfaceColor.Transmittance * Math.Abs(directionCosine) / Math.PI;
                }
                case SurfaceType.Transparent:
                    // Transparent surfaces attenuate by transmittance alone, whatever the angle.
                    return material.SurfaceColor.Transmittance;
                case SurfaceType.None:
                default:
                    return 1;
            }
        }

        private SurfaceMaterial? GetSurfaceMaterial(string? id)
        {
            return id == null ? DefaultMaterial : Materials.GetValueOrDefaultValrefen(id, DefaultMaterial);
        }

        /// <summary>
        /// Translucent material used for surfaces with no id or an unknown id; each calculation
        /// instance has its own.
        /// </summary>
        private readonly SurfaceMaterial DefaultMaterial = new SurfaceMaterial(null, "Default", SurfaceType.Translucent, new Color4(0.5, 0.5, 0.5, 0));

        /// <summary>
        /// Static variant that sums direct illuminance from every source with no occlusion, no
        /// minimum-contribution cutoff and no progress reporting.
        /// </summary>
        public static double CalculateIlluminanceBasic(IReadOnlyList<LuminaireInstance> luminaires, Vector3 meterPosition, Vector3 meterDirection)
        {
            var totalIlluminance = 0.0;
            foreach (var luminaire in luminaires)
            {
                foreach (var transformedSource in luminaire.TransformedSources)
                {
                    var illuminance = CalculateIlluminanceBasic(transformedSource, meterPosition, meterDirection);
                    totalIlluminance += illuminance;
                }
            }
            
            return totalIlluminance;
        }

        public static double CalculateIlluminanceBasic(SourceInstance transformedSource, Vector3 meterPosition, Vector3 meterDirection)
        {
            // Segment from the source position (the transform's translation) to the meter.
            var line = new LineSegment3(transformedSource.Transform.Translation, meterPosition);
            var directionCosine = Vector3.AngleCosine(line.Direction, meterDirection);
            // Only a negative cosine counts, meaning light arrives against the meter's facing
            // direction. Example: a source at (0,0,3) and an upward-facing meter at the origin
            // give a line direction of (0,0,-1) and a cosine of -1.
            if (directionCosine < 0)
            {
                // The world direction is mapped through the inverse transform into the source's
                // own frame, where its photometry is defined.
                var relativeDirection = line.Direction.Transform(transformedSource.Transform.Inverse, true, false);
                var intensity = transformedSource.Definition.FactoredPhotometry.Intensity(relativeDirection);
                if (intensity > 0 && line.LengthSquared > 0)
                {
                    // Inverse-square cosine law. Example: intensity 900 from 3 m directly overhead
                    // gives 900 × 1 / 9 = 100.
                    var illuminance = intensity * -directionCosine / line.LengthSquared;
                    return illuminance;
                }
            }
            return 0;
        }

        /// <summary>
        /// Calculates the illuminance metric for a calc point series
        /// </summary>
        /// <param name="series">Calc point series</param>
        /// <returns>Calculation result</returns>
        private ImmutableArray<CalcPoints.SeriesResult> CalculateIlluminance(CalcPoints.Series series)
        {
            // The metric name serves as resultId for the single result.
            return ImmutableArray.Create(CalculateResult(CalcPoints.Metric.DirectIlluminance, CalcPoints.Metric.DirectIlluminance.ToString(), series, i => CalculateIlluminance(series, i)));
        }

        /// <summary>
        /// Calculates the illuminance metric for a calc point series, for a given index of the series
        /// </summary>
        /// <param name="series">Calc point series</param>
        /// <param name="i">Index in series</param>
        private double CalculateIlluminance(CalcPoints.Series series, int i)
        {
            // Uses the point's position and the meter direction given by the series for index i.
            return CalculateIlluminance(series.Positions[i], series.Directions(i));
        }

        /// <summary>
        /// Calculates the illuminance metric naively
        /// </summary>
        private double CalculateIlluminance(Vector3 meterPosition, Vector3 meterDirection)
        {
            // Sums contributions from every transformed source of every luminaire at one point.
            var totalIlluminance = 0.0;
            foreach (var luminaire in Luminaires)
            {
                foreach (var transformedSource in luminaire.TransformedSources)
                {
                    var illuminance = CalculateIlluminance(transformedSource, meterPosition, meterDirection);
                    totalIlluminance += illuminance;
                }
            }
            // One value per point, matching the single DirectIlluminance result.
            UpdateProgress(1);
            return totalIlluminance;
        }

        /// <summary>
        /// Calculates the illuminance metric
        /// </summary>
        private double CalculateIlluminance(SourceInstance transformedSource, Vector3 meterPosition, Vector3 meterDirection)
        {
            var line = new LineSegment3(transformedSource.Transform.Translation, meterPosition);
            var directionCosine = Vector3.AngleCosine(line.Direction, meterDirection);
            if (directionCosine < 0)
            {
                var relativeDirection = line.Direction.Transform(transformedSource.Transform.Inverse, true, false);
                var intensity = transformedSource.Definition.FactoredPhotometry.Intensity(relativeDirection);
                if (intensity > 0 && line.LengthSquared > 0)
                {
                    var illuminance = intensity * -directionCosine / line.LengthSquared;
                    // Contributions below MinimumIlluminanceContribution, judged before occlusion,
                    // are returned as 0 and skip the intersection test.
                    if (illuminance >= Options.MinimumIlluminanceContribution)
                    {
                        // With nothing to intersect, the unoccluded value is returned directly.
                        if (Intersector.CanIntersect)
                        {
                            var occlusionFactor = CalculateOcclusionFactor(line);
                            illuminance *= occlusionFactor;
                        }
                        return illuminance;
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Calculates the illuminance and max intensity metrics for a calculation point series
        /// </summary>
        /// <param name="series">Calculation point series</param>
        /// <returns>Calculation result</returns>
        private ImmutableArray<CalcPoints.SeriesResult> CalculateIlluminanceAndMaxIntensity(CalcPoints.Series series)
        {
            // The paired Toggle calls bracket this series' work under the method name in the
            // profiler.
            Profiler.Toggle(nameof(CalculateIlluminanceAndMaxIntensity));
            // Both results use an empty resultId; the calculator returns an (illuminance,
            // intensity) pair per point.
            var result = CalculateResult((CalcPoints.Metric.DirectIlluminance, CalcPoints.Metric.MaximumIntensity), series, "", i => CalculateIlluminanceAndMaxIntensity(series.Positions[i], series.Directions(i))).ToImmutableArray();
            Profiler.Toggle(nameof(CalculateIlluminanceAndMaxIntensity));
            return result;
        }

        /// <summary>
        /// Calculates the illuminance and max intensity metrics, for a given index of the series
        /// </summary>
        /// <param name="meterPosition">Position to calculate at</param>
        /// <param name="meterDirection">Direction to calculate at</param>
        private (double, double) CalculateIlluminanceAndMaxIntensity(Vector3 meterPosition, Vector3 meterDirection)
        {
            var values = (0.0, 0.0);
            foreach (var luminaire in Luminaires)
            {
                foreach (var transformedSource in luminaire.TransformedSources)
                {
                    var contribution = CalculateIlluminanceAndMaxIntensity(transformedSource, meterPosition, meterDirection);
                    // Illuminance adds up across sources while intensity keeps the maximum.
                    // Example: contributions (20, 500) and (5, 800) give (25, 800).
                    values = (values.Item1 + contribution.Item1, Math.Max(values.Item2, contribution.Item2));
                }
            }
            // Counts two values per point because one pass yields both metrics.
            UpdateProgress(2);
            return values;
        }

        /// <summary>
        /// Calculates the illuminance and max intensity metrics
        /// <remarks>Calculates illuminance and max intensity on same pass to eliminate some redundanct calculations</remarks>
        /// </summary>
        private (double, double) CalculateIlluminanceAndMaxIntensity(SourceInstance transformedSource, Vector3 meterPosition, Vector3 meterDirection)
        {
            var line = new LineSegment3(transformedSource.Transform.Translation, meterPosition);
            var directionCosine = Vector3.AngleCosine(line.Direction, meterDirection);
            if (directionCosine < 0)
            {
                var relativeDirection = line.Direction.Transform(transformedSource.Transform.Inverse, true, false);
                var intensity = transformedSource.Definition.FactoredPhotometry.Intensity(relativeDirection);
                if (intensity > 0 && line.LengthSquared > 0)
                {
                    var illuminance = intensity * -directionCosine / line.LengthSquared;
                    if (illuminance >= Options.MinimumIlluminanceContribution)
                    {
                        if (Intersector.CanIntersect)
                        {
                            var occlusionFactor = CalculateOcclusionFactor(line);
                            illuminance *= occlusionFactor;
                            // Intensity is scaled by the same occlusion factor, so the maximum
                            // reflects what reaches the point; sources under the illuminance
                            // cutoff add (0, 0) and so never set the maximum.
                            intensity *= occlusionFactor;
                        }
                        return (illuminance, intensity);
                    }
                }
            }
            return (0, 0);
        }

        private ImmutableArray<CalcPoints.SeriesResult> CalculateGlareRating(CalcPoints.Series series, CalcPoints.SeriesResult illuminance, double reflectance)
        {
            Profiler.Toggle(nameof(CalculateGlareRating));
            // The statistics over the earlier illuminance result supply the Average used below.
            var statisticsOptions = new CalcPoints.StatisticsOptions(10, 100, 1, 1.5);
            var statistics = new CalcPoints.Statistics(new[] { illuminance }, new[] { series }, statisticsOptions);
            // Background term: 0.035 × average × reflectance / π. Example: average 200 and
            // reflectance 0.2 give 0.035 × 40 / π ≈ 0.446.
            var veilingLuminanceEnvironment = 0.035 * (statistics.Average * reflectance / Math.PI);
            // One result per observer, each keyed by the observer's Id.
            var results = series.Observers.Select(observer => CalculateGlareRating(observer, series, veilingLuminanceEnvironment)).ToImmutableArray();
            Profiler.Toggle(nameof(CalculateGlareRating));
            return results;
        }

        private SeriesResult CalculateGlareRating(CalcPoints.Observer observer, CalcPoints.Series series, double veilingLuminanceEnvironment)
        {
            // Each point of the series is rated as seen from this observer's position.
            return CalculateResult(CalcPoints.Metric.GlareRating, observer.Id, series, i => CalculateGlareRating(series.Positions[i], observer.Position, veilingLuminanceEnvironment));
        }

        private double CalculateGlareRating(Vector3 meterPosition, Vector3 observerPosition, double veilingLuminanceEnvironment)
        {
            // The observer looks from its own position toward the point, and this vector is used
            // as the viewing direction.
            var directionToMeter = meterPosition - observerPosition;
            // Sums the per-source veiling terms along that view and multiplies the sum by 10.
            var veilingLuminance = CalculateVeilingLuminanceGlareRating(observerPosition, directionToMeter) * 10.0;
            // Formula 27 + 24·log10(Lv / Lve^0.9), passed through Bound(10, 90). Example: Lve ≈
            // 0.446 gives Lve^0.9 ≈ 0.483, and Lv ≈ 4.83 gives a ratio of 10, so 27 + 24 = 51. An
            // Lv of 0 makes the log negative infinity before Bound.
            var glareRating = (27 + 24.0 * Math.Log10(veilingLuminance / Math.Pow(veilingLuminanceEnvironment, 0.9))).Bound(10, 90);
            // One value per point for each observer.
            UpdateProgress(1);
            return glareRating;
        }

        private double CalculateVeilingLuminanceGlareRating(Vector3 observerPosition, Vector3 observerDirection)
        {
            var totalVeilingLuminance = 0.0;
            foreach (var luminaire in Luminaires)
            {
                foreach (var transformedSource in luminaire.TransformedSources)
                {
                    var veilingLuminance = CalculateVeilingLuminanceGlareRating(transformedSource, observerPosition, observerDirection);
                    totalVeilingLuminance += veilingLuminance;
                }
            }
            return totalVeilingLuminance;
        }

        private double CalculateVeilingLuminanceGlareRating(SourceInstance source, Vector3 observerPosition, Vector3 observerDirection)
        {
            // Reuses the occluded, thresholded illuminance with the view direction as the meter
            // direction, so only sources in front of the observer add anything.
            var illuminance = CalculateIlluminance(source, observerPosition, observerDirection);
            // Angle in degrees between the line of sight and the direction to the source.
            var angle = Vector3.Angle(observerDirection, source.Transform.Translation - observerPosition).ToDegrees();
            var veilingLuminance = 0.0;
            // Only sources strictly between 1.5° and 60° off the line of sight count, each adding
            // E / θ². Example: E = 2 at θ = 10° adds 0.02.
            if (angle > 1.5 && angle < 60)
                veilingLuminance = illuminance / (angle * angle);
            return veilingLuminance;
        }

        /// <summary>
        /// Builds a synthetic scene of the given size: a luminaire grid at ceiling height Z, a
        /// calculation grid on the floor, and checkerboard surfaces at half height with no
        /// materials, so DefaultMaterial applies.
        /// </summary>
        public static DirectLightingCalculation CreateTest(Vector3 environmentSize, PhotometricData photometry, Vector2 luminaireCount, Vector2 calcPointsCount, Vector2 surfaceCount, DirectLightingCalculationOptions calculationOptions, LineSurfaceIntersectorOptions intersectorOptions)
        {
            var luminaires = CreateLuminaires(photometry, environmentSize.Z, environmentSize.ToVector2(), luminaireCount);
            // The null-forgiving operator covers CreateCalcPoints returning null for a zero count.
            var calcPoints = CreateCalcPoints(environmentSize.ToVector2(), calcPointsCount)!;
            var calcPointsDefinitions = new CalcPoints.DefinitionGroup(new[] { calcPoints });
            // Series are generated from the single test definition.
            var calcPointsSeries = new CalcPoints.SeriesGroup(calcPointsDefinitions.Definitions);
            var surfaces = CreateSurfaces(environmentSize, surfaceCount);
            var materials = new List<SurfaceMaterial>();
            return new DirectLightingCalculation("Test", luminaires, calcPointsDefinitions, calcPointsSeries, surfaces, materials, calculationOptions, intersectorOptions);
        }

        private static List<LuminaireInstance> CreateLuminaires(PhotometricData photometry, double luminaireHeight, Vector2 size, Vector2 count)
        {
            // A zero count on both axes yields no luminaires.
            if (count.MagnitudeSquared() == 0)
                return new List<LuminaireInstance>();
            // Dividing by count - 1 places luminaires from 0 to size inclusive, and a count of 1
            // places one at 0. Example: size 10 and count 3 give spacing 5 and positions 0, 5 and
            // 10.
            var spacing = new Vector2(size.X / (count.X == 1 ? count.X : (count.X - 1)), size.Y / (count.Y == 1 ? count.Y : (count.Y - 1)));
            // All luminaires share one definition with a single source built from the given
            // photometry.
            var definition = new LuminaireDefinition(new SourceInstance(new SourceDefinition(photometry)));
            var luminaires = new List<LuminaireInstance>();
            for (int i = 0; i < count.X; i++)
                for (int j = 0; j < count.Y; j++)
                {
                    // Each luminaire is translated to its grid cell at the given height.
                    var transform = Transform3.CreateTranslation(new Vector3(i * spacing.X, j * spacing.Y, luminaireHeight));
                    var luminaire = new LuminaireInstance(definition, transform);
                    luminaires.Add(luminaire);
                }
            return luminaires;
        }

        private static CalcPoints.SimpleDefinition? CreateCalcPoints(Vector2 size, Vector2 count)
        {
            // A zero count on both axes gives no definition.
            if (count.MagnitudeSquared() == 0)
                return null;
            // Per-axis spacing. Example: size 10 and count 5 give a spacing of 2.
            var spacing = size / count;
            var region = new Region3(new Surface3(Polygon3.CreateRectangle(size.X, size.Y)));
            // The floor rectangle is left at the origin, since the translation is zero.
            var geometry = new CalcPoints.SimpleGeometry(region.Transform(Transform3.CreateTranslation(new Vector3(0, 0, 0))));
            var options = new CalcPoints.SimpleOptions(new CalcPoints.RegionOptions(spacing, new CalcPoints.MeterAimingOptions(CalcPoints.MeterAimingMode.HorizontalUp)));
            // The test definition requests direct illuminance only.
            var metric = CalcPoints.Metric.DirectIlluminance;
            return new CalcPoints.SimpleDefinition("Test", "1234", null, metric, geometry, options);
        }

        private static List<Surface3> CreateSurfaces(Vector3 environmentSize, Vector2 count)
        {
            // A zero count on both axes yields no surfaces.
            if (count.MagnitudeSquared() == 0)
                return new List<Surface3>();
            var doubling = count / 1;
            // Tile size and spacing are equal, so neighbouring tiles touch edge to edge.
            var size = environmentSize.ToVector2() / doubling;
            var spacing = environmentSize.ToVector2() / doubling;
            var surfaces = new List<Surface3>();
            var surface = new Surface3(Polygon3.CreateRectangle(size.X, size.Y));
            for (int i = 0; i < doubling.X; i++)
                for (int j = 0; j < doubling.Y; j++)
                    if ((i + j).IsOdd() == false)
                    {
                        var x = i * spacing.X;
                        var y = j * spacing.Y;
                        // Tiles sit at half the environment height, between the luminaires and the
                        // floor grid.
                        var z = environmentSize.Z / 2;
                        surfaces.Add(surface.Transform(Transform3.CreateTranslation(new Vector3(x, y, z))));
                    }
            return surfaces;
        }

        /// <summary>
        /// Run lifecycle: None until a run starts, Initializing and then Calculating during it,
        /// ending in Complete, Cancelled or Error.
        /// </summary>
        public enum Status
        {
            None,
            Initializing,
            Calculating,
            Error,
            Cancelled,
            Complete,
        }
    }
}
