/*
 * Wraps one set of raw annual daylight results and derives the standard daylight metrics from
 * them, using per-definition settings, a settings library and daylight saving time settings. For
 * every enabled definition and each of its series, it picks the samples to use (occupied hours, or
 * all hours for the exposure metrics). It passes each sample's value at a calc point through a
 * metric-specific transform, then aggregates the values per point into a SeriesResult. Those
 * temporal results feed the per-metric statistics and the spatial maps, and each layer is cached
 * lazily in a dictionary. Only the four DataMember fields are serialized and compared, and
 * OnDeserializing rebuilds the caches empty.
 */
using Valrefen.Core.CalcPoints;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// The four serialized fields are set only in the constructor; everything else is a cache that
    /// fills as results are requested.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class AnnualDaylightResults : IEquatable<AnnualDaylightResults>
    {
        #region Public Settings/Properties

        /// <summary>
        /// Shared by every instance; when true, definitions, series and points are processed with
        /// PLINQ, and AsOrdered keeps the output in the same order as the sequential path.
        /// </summary>
        public static bool MultiThreaded { get; set; }

        #endregion Public Settings/Properties

        #region Private Fields

        /// <summary>
        /// Raw per-sample results plus the samples, definitions, series and the lookup from a
        /// solar-time sample to its index in each result list.
        /// </summary>
        [DataMember(Name = "Data")]
        private AnnualDaylightResultsData _Data;

        /// <summary>
        /// Source of the results settings that CalcPointsSettings refers to by id.
        /// </summary>
        [DataMember(Name = "Library")]
        private AnnualDaylightResultsSettingsLibrary _Library;

        /// <summary>
        /// Keyed by definition id, giving whether the definition is enabled and which results
        /// settings id it uses.
        /// </summary>
        [DataMember(Name = "CalcPointsSettings")]
        private ImmutableDictionary<string, AnnualDaylightCalcPointsSettings> _CalcPointsSettings;

        /// <summary>
        /// Applied to every incoming sample before its index is looked up, because results are
        /// indexed by solar time.
        /// </summary>
        [DataMember(Name = "DaylightSavingTime")]
        private DaylightSavingTimeSettings _DaylightSavingTime;

        /// <summary>
        /// Fallback when a settings id is not found in the library, and the id given to every
        /// definition when no calc points settings are passed in.
        /// </summary>
        private AnnualDaylightResultsSettings DefaultResultsSettings = AnnualDaylightResultsSettings.IES_LM_83_2012;

        /// <summary>
        /// Per definition id, the result-list indices of occupied samples; guarded by a lock
        /// because per-series work may run in parallel.
        /// </summary>
        private Dictionary<string, List<int>> _OccupiedSampleIndices = new Dictionary<string, List<int>>();
        /// <summary>
        /// Per-metric caches of temporal results and statistics, filled on first request.
        /// </summary>
        private Dictionary<DaylightMetric, ResultGroup> _TemporalResults = new Dictionary<DaylightMetric, ResultGroup>();
        private Dictionary<DaylightMetric, Statistics> _StatisticResults = new Dictionary<DaylightMetric, Statistics>();
        /// <summary>
        /// Keyed by map type and optionally a definition id.
        /// </summary>
        private Dictionary<TemporalMapKey, AnnualDaylightTemporalMap> _TemporalMaps = new Dictionary<TemporalMapKey, AnnualDaylightTemporalMap>();
        /// <summary>
        /// Keyed at three levels: whole metric, one definition, or one series of a definition.
        /// </summary>
        private Dictionary<SpatialMapKey, SurfaceGeometry3> _SpatialMaps = new Dictionary<SpatialMapKey, SurfaceGeometry3>();
        /// <summary>
        /// Built on first read of ResultsSettings; not serialized and not reset on deserializing,
        /// so it stays null until then.
        /// </summary>
        private Dictionary<string, AnnualDaylightResultsSettings> _ResultsSettings;
        /// <summary>
        /// Lazily built from CalcPointsSettings, as is _CalcPointsSeries below.
        /// </summary>
        private DefinitionGroup _CalcPointsDefinitions;
        private SeriesGroup _CalcPointsSeries;
        /// <summary>
        /// Holds the hash once computed; valid because the fields it hashes are never reassigned.
        /// </summary>
        private int? _hashCodeCache;

        /// <summary>
        /// DataContractSerializer does not run field initializers or constructors, so this restores
        /// the non-serialized defaults and empty caches; without it the first cache lookup would
        /// hit a null dictionary.
        /// </summary>
        [OnDeserializing]
        private void OnDeserializing(StreamingContext context)
        {
            DefaultResultsSettings = AnnualDaylightResultsSettings.IES_LM_83_2012;
            _OccupiedSampleIndices = new Dictionary<string, List<int>>();
            _TemporalResults = new Dictionary<DaylightMetric, ResultGroup>();
            _StatisticResults = new Dictionary<DaylightMetric, Statistics>();
            _TemporalMaps = new Dictionary<TemporalMapKey, AnnualDaylightTemporalMap>();
            _SpatialMaps = new Dictionary<SpatialMapKey, SurfaceGeometry3>();
        }

        #endregion Private Fields

        #region Public Constructor

        /// <summary>
        /// Same as passing null for the library, calc points settings and daylight saving time, so
        /// all three take their defaults.
        /// </summary>
        public AnnualDaylightResults(AnnualDaylightResultsData data)
            : this(data, null, null, null)
        {
        }

        /// <summary>
        /// Null library becomes an empty library and null daylight saving time becomes default
        /// settings. Null calc points settings enables every definition in data with the default
        /// settings id, which dereferences data.
        /// </summary>
        public AnnualDaylightResults(AnnualDaylightResultsData data, AnnualDaylightResultsSettingsLibrary library, ImmutableDictionary<string, AnnualDaylightCalcPointsSettings> calcPointsSettings, DaylightSavingTimeSettings daylightSavingTime)
        {
            _Data = data;
            _Library = library ?? new AnnualDaylightResultsSettingsLibrary();
            // For example, definitions "A" and "B" give {A: enabled, default id; B: enabled,
            // default id}.
            _CalcPointsSettings = calcPointsSettings ?? data.Definitions.Definitions.ToImmutableDictionary(d => d.Id, d => new AnnualDaylightCalcPointsSettings(enabled: true, resultsSettingsId: DefaultResultsSettings.Id));
            _DaylightSavingTime = daylightSavingTime ?? new DaylightSavingTimeSettings();
        }

        #endregion Public Constructor

        #region Public Properties/Methods

        public AnnualDaylightResultsData Data
        {
            get { return _Data; }
        }
        /// <summary>
        /// Converts the sample to solar time, fetches every result at that time for the metric, and
        /// keeps only those from enabled definitions.
        /// </summary>
        public IEnumerable<SeriesResult> SampleResults(DaylightSample sample, Metric metric)
        {
            return Data.GetResults(sample.ToSolarTime(DaylightSavingTime), metric).Where(r => CalcPointsDefinitions.HasDefinition(r.DefinitionId));
        }

        /// <summary>
        /// Unlike the overload above, this filters only by the given definition id and does not
        /// check whether it is enabled.
        /// </summary>
        public IEnumerable<SeriesResult> SampleResults(DaylightSample sample, Metric metric, string definitionId)
        {
            return Data.GetResults(sample.ToSolarTime(DaylightSavingTime), metric).Where(r => r.DefinitionId == definitionId);
        }
        #endregion Public Properties/Methods

        #region Public Settings

        public AnnualDaylightResultsSettingsLibrary Library
        {
            get { return _Library; }
        }

        public ImmutableDictionary<string, AnnualDaylightCalcPointsSettings> CalcPointsSettings
        {
            get { return _CalcPointsSettings; }
        }

        public DaylightSavingTimeSettings DaylightSavingTime
        {
            get { return _DaylightSavingTime; }
        }

        /// <summary>
        /// Maps each calc points definition id to the library settings whose Id matches its
        /// ResultsSettingsId, or to the default when the lookup yields null. Its keys are exactly
        /// those of CalcPointsSettings, so indexing it with any other definition id throws
        /// KeyNotFoundException.
        /// </summary>
        public IReadOnlyDictionary<string, AnnualDaylightResultsSettings> ResultsSettings
        {
            get { return _ResultsSettings ?? (_ResultsSettings = CalcPointsSettings.ToDictionary(q => q.Key, q => Library.ResultsSettings.SingleOrDefaultIfMultiple(s => s.Id == q.Value.ResultsSettingsId) ?? DefaultResultsSettings)); }
        }

        #endregion Public Settings

        #region Public Attributes

        public DefinitionGroup CalcPointsDefinitions
        {
            // A definition absent from CalcPointsSettings is judged by the Enabled value of a
            // newly constructed settings object.
            get { return _CalcPointsDefinitions ?? (_CalcPointsDefinitions = new DefinitionGroup(Data.Definitions.Definitions.Where(d => CalcPointsSettings.GetValueOrDefaultValrefen(d.Id, new AnnualDaylightCalcPointsSettings()).Enabled))); }
        }

        /// <summary>
        /// All series of enabled definitions, taken from Data.Series; every temporal result is
        /// computed over this group.
        /// </summary>
        public SeriesGroup CalcPointsSeries
        {
            get { return _CalcPointsSeries ?? (_CalcPointsSeries = new SeriesGroup(CalcPointsDefinitions.Definitions.SelectMany(d => Data.Series.DefinitionIdLookup[d.Id]))); }
        }

        #endregion Public Attributes

        #region Public Results

        /// <summary>
        /// Gets the indices of samples that count as occupied under the definition's own schedule,
        /// computing them once per definition id.
        /// </summary>
        private List<int> OccupiedSampleIndices(string definitionId)
        {
            // The whole check-then-fill runs inside the lock so parallel series of one definition
            // compute the list only once.
            lock (_OccupiedSampleIndices)
            {
                if (!_OccupiedSampleIndices.ContainsKey(definitionId))
                {
                    var settings = ResultsSettings[definitionId];
                    // Keeps samples with occupancy above zero, converts each to solar time and
                    // maps it to its result index. Samples with no index come back as -1 and are
                    // dropped. For example, three samples with occupancy 1, 0, 1, where the third
                    // has no index, yield only the first sample's index.
                    var indices = Data.Samples
                        .Where(s => settings.OccupancySchedule.Occupancy(s) > 0)
                        .Select(s => s.ToSolarTime(DaylightSavingTime))
                        .Select(s => Data.SampleIndexLookup.GetValueOrDefaultValrefen(s, -1))
                        .Where(i => i >= 0)
                        .ToList();

                    _OccupiedSampleIndices[definitionId] = indices;
                }

                return _OccupiedSampleIndices[definitionId];
            }
        }

        /// <summary>
        /// Computes the result for a metric on its first request and then returns the cached
        /// ResultGroup.
        /// </summary>
        public ResultGroup TemporalResults(DaylightMetric metric)
        {
            if (!_TemporalResults.ContainsKey(metric))
            {
                var results = CalculateTemporalDefinitionResults(metric);
                _TemporalResults[metric] = results;
            }

            return _TemporalResults[metric];
        }

        private ResultGroup CalculateTemporalDefinitionResults(DaylightMetric metric)
        {
            IEnumerable<SeriesResult> GetResult(Definition d) => CalculateTemporalSeriesResults(d, metric);

            // Flattens the per-series results of every enabled definition into one sequence, in
            // definition order and then series order.
            var results = MultiThreaded
                ? (from d in CalcPointsDefinitions.Definitions.AsParallel().AsOrdered()
                   from r in GetResult(d)
                   select r)
                : (from d in CalcPointsDefinitions.Definitions
                   from r in GetResult(d)
                   select r);

            return new ResultGroup(results);
        }

        private IEnumerable<SeriesResult> CalculateTemporalSeriesResults(Definition definition, DaylightMetric metric)
        {
            // Throws if the definition has no entry in CalcPointsSeries, which holds only enabled
            // definitions.
            var seriesGroup = CalcPointsSeries.DefinitionIdLookup[definition.Id];
            return MultiThreaded
                ? from s in seriesGroup.AsParallel().AsOrdered()
                  select CalculateTemporalSeriesResult(s, metric)
                : from s in seriesGroup
                  select CalculateTemporalSeriesResult(s, metric);
            ;
        }

        /// <summary>
        /// Builds one result per calc point: take that point's value from each selected sample,
        /// transform it and aggregate. Both transform and aggregator use the thresholds and
        /// schedule of this series' definition.
        /// </summary>
        private SeriesResult CalculateTemporalSeriesResult(Series series, DaylightMetric metric)
        {
            var transform = ValuesTransform(series.DefinitionId, metric);
            var aggregator = ValuesAggregator(series.DefinitionId, metric);

            var valuesMetric = ValuesMetric(metric);
            // One SeriesResult per sample, in sample-index order, which is why
            // OccupiedSampleIndices can index straight into it.
            var results = Data.GetResults(series, valuesMetric);

            // Materialized with ToList so the index projection runs once, not once per calc point.
            IEnumerable<SeriesResult> occupied = UseOccupiedResults(metric)
                ? OccupiedSampleIndices(series.DefinitionId).Select(i => results[i]).ToList()
                : (IEnumerable<SeriesResult>)results;

            // Each SeriesResult.Values must have at least this many entries, because every point
            // index is read from every selected sample.
            var pointCount = series.Positions.Count();

            // For example, Basic DA with Minimum 300 and a point reading 250, 400, 500 and 100
            // over four occupied samples gives 0, 1, 1, 0. That sums to 2, and divided by an
            // OccupiedHoursCount of 4 gives 0.5.
            double aggregateValues(int i) => aggregator(occupied.Select(r => r.Values[i]).Select(transform));

            var values = MultiThreaded
                ? from i in Enumerable.Range(0, pointCount).ToArray().AsParallel().AsOrdered()
                  select aggregateValues(i)
                : from i in Enumerable.Range(0, pointCount)
                  select aggregateValues(i);

            // The result is labelled with the plain Metric mapped from the daylight metric, and
            // keeps the series and definition ids so it can be matched back later.
            return new SeriesResult(values, metric.ToMetric().ToString(), series.Id, series.DefinitionId, metric.ToMetric());
        }

        /// <summary>
        /// Both exposure metrics use every sample. All the other listed metrics, and any unlisted
        /// metric, use only occupied samples.
        /// </summary>
        private static bool UseOccupiedResults(DaylightMetric metric)
        {
            switch (metric)
            {
                case DaylightMetric.AverageIlluminance:
                case DaylightMetric.MinimumIlluminance:
                case DaylightMetric.MaximumIlluminance:
                case DaylightMetric.BasicDaylightAutonomy:
                case DaylightMetric.ContinuousDaylightAutonomy:
                case DaylightMetric.MinimumDaylightAutonomy:
                case DaylightMetric.MaximumDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomySupplementary:
                case DaylightMetric.UsefulDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomyExcessive:
                    return true;
                case DaylightMetric.AnnualDaylightExposure:
                case DaylightMetric.AnnualSunlightExposure:
                    return false;
                default:
                    return true;
            }
        }

        /// <summary>
        /// Only sunlight exposure reads direct illuminance; every other metric reads total
        /// illuminance.
        /// </summary>
        private static Metric ValuesMetric(DaylightMetric metric)
        {
            switch (metric)
            {
                case DaylightMetric.AnnualSunlightExposure:
                    return Metric.DirectIlluminance;
                default:
                    return Metric.Illuminance;
            }
        }

        /// <summary>
        /// Turns one sample value into what is summed or compared, using the Minimum and Maximum
        /// thresholds of the definition's DaylightAutonomy settings. The settings are looked up
        /// inside each lambda, so a missing metric entry throws when values are transformed, not
        /// here.
        /// </summary>
        private Func<double, double> ValuesTransform(string definitionId, DaylightMetric metric)
        {
            var settings = ResultsSettings[definitionId].MetricSettings;

            switch (metric)
            {
                case DaylightMetric.AverageIlluminance:
                case DaylightMetric.MinimumIlluminance:
                case DaylightMetric.MaximumIlluminance:
                    return q => q;
                case DaylightMetric.BasicDaylightAutonomy:
                    // Comparisons differ per metric. Basic DA and the useful range are inclusive,
                    // while maximum DA, excessive useful DA and sunlight exposure need a strictly
                    // higher value.
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.BasicDaylightAutonomy].Minimum ? 1 : 0;
                case DaylightMetric.ContinuousDaylightAutonomy:
                    // Partial credit: with Minimum 300, a reading of 150 gives 0.5 and a reading
                    // of 600 gives 2 before Bound(0, 1) is applied.
                    return q => (q / settings.DaylightAutonomy[DaylightMetric.ContinuousDaylightAutonomy].Minimum).Bound(0, 1);
                case DaylightMetric.MinimumDaylightAutonomy:
                    // Minimum DA and supplementary useful DA count a sample when the value falls
                    // strictly below Maximum.
                    return q => q < settings.DaylightAutonomy[DaylightMetric.MinimumDaylightAutonomy].Maximum ? 1 : 0;
                case DaylightMetric.MaximumDaylightAutonomy:
                    return q => q > settings.DaylightAutonomy[DaylightMetric.MaximumDaylightAutonomy].Minimum ? 1 : 0;
                case DaylightMetric.UsefulDaylightAutonomySupplementary:
                    return q => q < settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomySupplementary].Maximum ? 1 : 0;
                case DaylightMetric.UsefulDaylightAutonomy:
                    // Counts a sample only when Minimum <= q <= Maximum, so both limits count as
                    // useful.
                    return q => (q >= settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomy].Minimum) && (q <= settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomy].Maximum) ? 1 : 0;
                case DaylightMetric.UsefulDaylightAutonomyExcessive:
                    return q => q > settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomyExcessive].Minimum ? 1 : 0;
                case DaylightMetric.AnnualDaylightExposure:
                    return q => q;
                case DaylightMetric.AnnualSunlightExposure:
                    return q => q > settings.DaylightAutonomy[DaylightMetric.AnnualSunlightExposure].Minimum ? 1 : 0;
                default:
                    // Metrics not listed contribute zero for every sample.
                    return q => 0;
            }
        }

        /// <summary>
        /// Chooses how a point's transformed values reduce to one number.
        /// </summary>
        private Func<IEnumerable<double>, double> ValuesAggregator(string definitionId, DaylightMetric metric)
        {
            switch (metric)
            {
                case DaylightMetric.AverageIlluminance:
                    // Average illuminance divides by the schedule's occupied hour count rather
                    // than by the number of values.
                    return DaylightAutonomyAggregator(definitionId, accountForAllUncalculatedSamples: false);
                case DaylightMetric.MinimumIlluminance:
                    // Enumerable.Min and Max throw InvalidOperationException on an empty sequence,
                    // which happens when no occupied sample has an index.
                    return Enumerable.Min;
                case DaylightMetric.MaximumIlluminance:
                    return Enumerable.Max;
                case DaylightMetric.BasicDaylightAutonomy:
                case DaylightMetric.ContinuousDaylightAutonomy:
                case DaylightMetric.MaximumDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomyExcessive:
                    return DaylightAutonomyAggregator(definitionId, accountForAllUncalculatedSamples: false);
                case DaylightMetric.MinimumDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomySupplementary:
                    return DaylightAutonomyAggregator(definitionId, accountForAllUncalculatedSamples: true);
                case DaylightMetric.AnnualDaylightExposure:
                case DaylightMetric.AnnualSunlightExposure:
                    // Exposures total over all samples: daylight exposure sums illuminance and
                    // sunlight exposure counts the hours above the threshold.
                    return Enumerable.Sum;
                default:
                    return Enumerable.Sum;
            }
        }

        /// <summary>
        /// The denominator is the schedule's OccupiedHoursCount, not the number of values, and a
        /// zero count yields 0. With accountForAllUncalculatedSamples, each occupied hour lacking a
        /// value counts as 1. For example, with 10 occupied hours and 8 values summing to 3, the
        /// result is (3 + 2) / 10 = 0.5 instead of 3 / 10 = 0.3.
        /// </summary>
        private Func<IEnumerable<double>, double> DaylightAutonomyAggregator(string definitionId, bool accountForAllUncalculatedSamples)
        {
            var settings = this.ResultsSettings[definitionId];
            int occupiedHoursCount = settings.OccupancySchedule.OccupiedHoursCount;

            return !accountForAllUncalculatedSamples
                ? values => occupiedHoursCount == 0 ? 0 : values.Sum() / occupiedHoursCount
                : values => occupiedHoursCount == 0 ? 0 : (values.Sum() + (occupiedHoursCount - values.Count())) / occupiedHoursCount;
        }

        #endregion Public Results

        #region Public Statistics

        /// <summary>
        /// Statistics over all enabled definitions, cached per metric.
        /// </summary>
        public Statistics StatisticResults(DaylightMetric metric)
        {
            if (!_StatisticResults.ContainsKey(metric))
            {
                var results = CalculateStatisticResults(metric);

                _StatisticResults[metric] = results;
            }

            return _StatisticResults[metric];
        }

        /// <summary>
        /// Not cached; the per-definition statistics are rebuilt on every call, though the temporal
        /// results under them are cached.
        /// </summary>
        public Statistics StatisticResults(DaylightMetric metric, string definitionId)
        {
            return CalculateStatisticResults(metric, definitionId);
        }

        private Statistics CalculateStatisticResults(DaylightMetric metric)
        {
            return CalculateStatisticResults(metric, TemporalResults(metric).Results);
        }

        private Statistics CalculateStatisticResults(DaylightMetric metric, string definitionId)
        {
            return CalculateStatisticResults(metric, TemporalResults(metric).DefinitionIdLookup[definitionId]);
        }

        /// <summary>
        /// No results give an empty Statistics, one result passes its statistics through unchanged,
        /// and more are combined by the Statistics constructor.
        /// </summary>
        private Statistics CalculateStatisticResults(DaylightMetric metric, IEnumerable<SeriesResult> results)
        {
            var statistics = results.Select(r => CalculateStatisticResults(metric, r));
            var count = statistics.Count();

            switch (count)
            {
                case 0:
                    return new Statistics();
                case 1:
                    return statistics.Single();
                default:
                    return new Statistics(statistics);
            }
        }

        private Statistics CalculateStatisticResults(DaylightMetric metric, SeriesResult result)
        {
            // The cast throws InvalidCastException for any definition that is not a
            // SimpleDefinition; its MinimumCalcPointsSpacing goes into the options.
            var definition = (SimpleDefinition)CalcPointsDefinitions.FindDefinition(result.DefinitionId);

            var options = new StatisticsOptions(0, 0, definition.MinimumCalcPointsSpacing, SpatialValuesTransform(metric, definition.Id), SpatialValuesAggregator(metric));
            var series = CalcPointsSeries.FindSeries(result);

            return new Statistics(new SeriesResult[] { result }, new Series[] { series }, options);
        }

        /// <summary>
        /// Converts a point's temporal fraction into pass or fail against the metric's Temporal
        /// threshold, so averaging gives the fraction of points that pass. For example, with
        /// Temporal 0.5, a point at 0.55 gives 1. Sunlight exposure needs a strictly higher value.
        /// Illuminance and daylight exposure metrics fall to NaN.
        /// </summary>
        private Func<double, double> SpatialValuesTransform(DaylightMetric metric, string definitionId)
        {
            var settings = ResultsSettings[definitionId].MetricSettings;

            switch (metric)
            {
                case DaylightMetric.BasicDaylightAutonomy:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.BasicDaylightAutonomy].Temporal ? 1 : 0;
                case DaylightMetric.ContinuousDaylightAutonomy:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.ContinuousDaylightAutonomy].Temporal ? 1 : 0;
                case DaylightMetric.MinimumDaylightAutonomy:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.MinimumDaylightAutonomy].Temporal ? 1 : 0;
                case DaylightMetric.MaximumDaylightAutonomy:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.MaximumDaylightAutonomy].Temporal ? 1 : 0;
                case DaylightMetric.UsefulDaylightAutonomySupplementary:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomySupplementary].Temporal ? 1 : 0;
                case DaylightMetric.UsefulDaylightAutonomy:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomy].Temporal ? 1 : 0;
                case DaylightMetric.UsefulDaylightAutonomyExcessive:
                    return q => q >= settings.DaylightAutonomy[DaylightMetric.UsefulDaylightAutonomyExcessive].Temporal ? 1 : 0;
                case DaylightMetric.AnnualSunlightExposure:
                    return q => q > settings.DaylightAutonomy[DaylightMetric.AnnualSunlightExposure].Temporal ? 1 : 0;
                case DaylightMetric.None:
                default:
                    return (q) => double.NaN;
            }
        }

        /// <summary>
        /// Every branch averages the per-point values from SpatialValuesTransform.
        /// </summary>
        private static Func<IEnumerable<double>, double> SpatialValuesAggregator(DaylightMetric metric)
        {
            switch (metric)
            {
                case DaylightMetric.BasicDaylightAutonomy:
                case DaylightMetric.ContinuousDaylightAutonomy:
                case DaylightMetric.MinimumDaylightAutonomy:
                case DaylightMetric.MaximumDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomySupplementary:
                case DaylightMetric.UsefulDaylightAutonomy:
                case DaylightMetric.UsefulDaylightAutonomyExcessive:
                    return Enumerable.Average;
                case DaylightMetric.AnnualSunlightExposure:
                    return Enumerable.Average;
                default:
                    return Enumerable.Average;
            }
        }

        #endregion Public Statistics

        #region Public Maps

        /// <summary>
        /// Builds the whole-results map for a type on first request and reuses it; its key carries
        /// an empty definition id.
        /// </summary>
        public AnnualDaylightTemporalMap TemporalMap(DaylightTemporalMapType mapType)
        {
            var key = new TemporalMapKey(mapType);
            var map = _TemporalMaps.GetValueOrDefaultValrefen(key, null);

            if (map == null)
            {
                map = new AnnualDaylightTemporalMap(this, mapType);
                _TemporalMaps[key] = map;
            }

            return map;
        }

        /// <summary>
        /// Cached separately from the whole-results map because its key also carries the definition
        /// id.
        /// </summary>
        public AnnualDaylightTemporalMap TemporalMap(DaylightTemporalMapType mapType, Definition definition)
        {
            var key = new TemporalMapKey(mapType, definition.Id);
            var map = _TemporalMaps.GetValueOrDefaultValrefen(key, null);

            if (map == null)
            {
                map = new AnnualDaylightTemporalMap(this, mapType, definition);
                _TemporalMaps[key] = map;
            }

            return map;
        }

        /// <summary>
        /// Combines the cached map of each enabled definition into one geometry, caching both
        /// levels.
        /// </summary>
        public SurfaceGeometry3 SpatialMaps(DaylightMetric metric)
        {
            var key = new SpatialMapKey(metric);
            var map = _SpatialMaps.GetValueOrDefaultValrefen(key, null);

            if (map == null)
            {
                map = new SurfaceGeometry3(CalcPointsDefinitions.Definitions.Select(d => SpatialMaps(metric, d)));
                _SpatialMaps[key] = map;
            }

            return map;
        }

        public SurfaceGeometry3 SpatialMaps(DaylightMetric metric, Definition definition)
        {
            var key = new SpatialMapKey(metric, definition.Id);
            var map = _SpatialMaps.GetValueOrDefaultValrefen(key, null);

            if (map == null)
            {
                // Walks every series of the definition in Data.Series, building or reusing each
                // series map in turn.
                map = new SurfaceGeometry3(Data.Series.DefinitionIdLookup[definition.Id].Select(s => SpatialMaps(metric, definition, s)));
                _SpatialMaps[key] = map;
            }

            return map;
        }

        public SurfaceGeometry3 SpatialMaps(DaylightMetric metric, Definition definition, Series series)
        {
            var key = new SpatialMapKey(metric, definition.Id, series.Id);
            var map = _SpatialMaps.GetValueOrDefaultValrefen(key, null);

            if (map == null)
            {
                map = CalculateSpatialMap(metric, definition, series);
                _SpatialMaps[key] = map;
            }

            return map;
        }

        private SurfaceGeometry3 CalculateSpatialMap(DaylightMetric metric, Definition definition, Series series)
        {
            // Finds this series' temporal result and triangulates it with factor 4 onto the
            // definition's geometry.
            var results = TemporalResults(metric).FindResults(series).SingleOrDefaultIfMultiple();

            return SpatialMapCreator.CreateSpatialMap(definition, series, results, triangulationFactor: 4);
        }

        /// <summary>
        /// Maps for a single sample are not cached and are rebuilt on every call.
        /// </summary>
        public SurfaceGeometry3 SpatialMaps(Metric metric, DaylightSample sample)
        {
            return CalculateSpatialMaps(metric, sample);
        }

        public SurfaceGeometry3 SpatialMaps(Metric metric, DaylightSample sample, Definition definition)
        {
            return CalculateSpatialMaps(metric, sample, definition);
        }

        private SurfaceGeometry3 CalculateSpatialMaps(Metric metric, DaylightSample sample)
        {
            // The sample is converted to solar time first. A time with no index maps to -1, which
            // gives an empty geometry rather than an exception.
            var sampleIndex = Data.SampleIndexLookup.GetValueOrDefaultValrefen(sample.ToSolarTime(DaylightSavingTime), -1);

            return sampleIndex >= 0
                ? new SurfaceGeometry3(CalcPointsDefinitions.Definitions.Select(d => CalculateSpatialMaps(metric, sampleIndex, d)))
                : new SurfaceGeometry3();
            ;
        }

        private SurfaceGeometry3 CalculateSpatialMaps(Metric metric, DaylightSample sample, Definition definition)
        {
            var sampleIndex = Data.SampleIndexLookup.GetValueOrDefaultValrefen(sample.ToSolarTime(DaylightSavingTime), -1);

            if (sampleIndex >= 0)
            {
                return CalculateSpatialMaps(metric, sampleIndex, definition);
            }

            return new SurfaceGeometry3();
        }

        private SurfaceGeometry3 CalculateSpatialMaps(Metric metric, int sampleIndex, Definition definition)
        {
            // Uses every series of the definition in Data.Series, each reading its raw result at
            // the given sample index.
            return new SurfaceGeometry3(Data.Series.DefinitionIdLookup[definition.Id].Select(s => CalculateSpatialMap(metric, sampleIndex, definition, s)));
        }

        private SurfaceGeometry3 CalculateSpatialMap(Metric metric, int sampleIndex, Definition definition, Series series)
        {
            // Reads the raw metric value at this one sample, with no transform or aggregation.
            var result = Data.GetResults(series, metric)[sampleIndex];

            return SpatialMapCreator.CreateSpatialMap(definition, series, result, triangulationFactor: 4);
        }

        #endregion Public Maps

        #region Private Caches

        /// <summary>
        /// Value key for temporal map caching, equal when map type and definition id match. An
        /// empty definition id marks the whole-results map, and the hash is cached because both
        /// properties are get-only.
        /// </summary>
        [ImmutableObject(true)]
        [DataContract(Namespace = "")]
        private class TemporalMapKey : IEquatable<TemporalMapKey>
        {
            private int? _hashCodeCache;

            #region Private Constructor

            public TemporalMapKey(DaylightTemporalMapType mapType) : this(mapType, string.Empty)
            { }

            public TemporalMapKey(DaylightTemporalMapType mapType, string definitionId)
            {
                MapType = mapType;
                DefinitionId = definitionId;
            }

            #endregion Private Constructor

            #region Public Attributes

            [DataMember]
            public DaylightTemporalMapType MapType { get; }
            [DataMember]
            public string DefinitionId { get; }

            #endregion Public Attributes

            #region Overrides

            public override bool Equals(object other)
            {
                if (ReferenceEquals(this, other))
                    return true;

                if (other == null)
                    return false;

                if (GetType() != other.GetType())
                    return false;

                // After the type check this runs the typed comparison below.
                return Equals((TemporalMapKey)other);
            }

            public bool Equals(TemporalMapKey other)
            {
                if (other == null)
                    return false;

                // Compares members with MemberwiseSingleObjectComparer rather than reference
                // equality.
                var comparer = new MemberwiseSingleObjectComparer();

                if (!comparer.Equals(MapType, other.MapType))
                    return false;

                if (!comparer.Equals(DefinitionId, other.DefinitionId))
                    return false;

                return true;
            }

            public override int GetHashCode()
            {
                if (_hashCodeCache != null)
                    return _hashCodeCache.Value;

                // A null definition id hashes as 0.
                _hashCodeCache = HashCodeCreator.Create(MapType.GetHashCode(), DefinitionId?.GetHashCode() ?? 0);

                return _hashCodeCache.Value;
            }

            #endregion Overrides
        }

        /// <summary>
        /// Value key for spatial map caching. Unused levels hold empty strings, so a whole-metric
        /// or whole-definition key differs from a per-series key unless an id is itself empty.
        /// </summary>
        [ImmutableObject(true)]
        [DataContract(Namespace = "")]
        private class SpatialMapKey : IEquatable<SpatialMapKey>
        {
            private int? _hashCodeCache;

            #region Private Constructor

            public SpatialMapKey(DaylightMetric metric) : this(metric, string.Empty)
            { }

            public SpatialMapKey(DaylightMetric metric, string definitionId) : this(metric, definitionId, string.Empty)
            { }

            public SpatialMapKey(DaylightMetric metric, string definitionId, string seriesId)
            {
                Metric = metric;
                DefinitionId = definitionId;
                SeriesId = seriesId;
            }

            #endregion Private Constructor

            #region Public Attributes

            [DataMember]
            public DaylightMetric Metric { get; }
            [DataMember]
            public string DefinitionId { get; }
            [DataMember]
            public string SeriesId { get; }

            #endregion Public Attributes

            #region Overrides

            public override bool Equals(object other)
            {
                if (ReferenceEquals(this, other))
                    return true;

                if (other == null)
                    return false;

                if (GetType() != other.GetType())
                    return false;

                return Equals((SpatialMapKey)other);
            }

            public bool Equals(SpatialMapKey other)
            {
                if (other == null)
                    return false;

                // All three members must match for two keys to be equal.
                var comparer = new MemberwiseSingleObjectComparer();

                if (!comparer.Equals(Metric, other.Metric))
                    return false;

                if (!comparer.Equals(DefinitionId, other.DefinitionId))
                    return false;

                if (!comparer.Equals(SeriesId, other.SeriesId))
                    return false;

                return true;
            }

            public override int GetHashCode()
            {
                if (_hashCodeCache != null)
                    return _hashCodeCache.Value;

                // Null ids hash as 0, matching the way Equals compares them.
                _hashCodeCache = HashCodeCreator.Create(Metric.GetHashCode(), DefinitionId?.GetHashCode() ?? 0, SeriesId?.GetHashCode() ?? 0);

                return _hashCodeCache.Value;
            }

            #endregion Overrides
        }

        #endregion Private Caches

        #region Overrides

        public override bool Equals(object other)
        {
            if (ReferenceEquals(this, other))
                return true;

            if (other == null)
                return false;

            if (GetType() != other.GetType())
                return false;

            return Equals((AnnualDaylightResults)other);
        }

        /// <summary>
        /// Compares only the four serialized fields; the caches and lazily derived settings play no
        /// part.
        /// </summary>
        public bool Equals(AnnualDaylightResults other)
        {
            if (other == null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_Data, other._Data))
                return false;

            if (!comparer.Equals(_Library, other._Library))
                return false;

            if (!comparer.Equals(_CalcPointsSettings, other._CalcPointsSettings))
                return false;

            if (!comparer.Equals(_DaylightSavingTime, other._DaylightSavingTime))
                return false;

            return true;
        }

        /// <summary>
        /// Leaves out _CalcPointsSettings, which Equals does compare. Instances that differ only
        /// there share a hash but are not equal.
        /// </summary>
        public override int GetHashCode()
        {
            if (_hashCodeCache != null)
                return _hashCodeCache.Value;

            _hashCodeCache = HashCodeCreator.Create(_Data?.GetHashCode() ?? 0, _Library?.GetHashCode() ?? 0, _DaylightSavingTime?.GetHashCode() ?? 0);

            return _hashCodeCache.Value;
        }

        #endregion Overrides
    }
}
