using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Core
{
    /// <summary>
    /// Annual daylight illuminance through time: the average over the points (of one definition,
    /// or of all) at each valid sample, reduced per hour of the day, per hour of each month or
    /// per day of the year as the map type says. Values holds one row per month for the monthly
    /// types and a single row otherwise; buckets with no sample are NaN.
    /// </summary>
    public class AnnualDaylightTemporalMap
    {
        public AnnualDaylightTemporalMap(AnnualDaylightResults results, DaylightTemporalMapType mapType)
            : this(results, mapType, null)
        {
        }

        public AnnualDaylightTemporalMap(AnnualDaylightResults results, DaylightTemporalMapType mapType, Definition? definition)
        {
            MapType = mapType;
            Definition = definition;
            var data = results.Data;
            var samples = Enumerable.Range(0, data.Samples.Length)
                .Where(i => data.SampleIsValid[i])
                .Select(i => (sample: data.Samples[i], value: (definition is null ? data.GetResults(i, Metric.Illuminance) : data.GetResults(definition, i, Metric.Illuminance))
                    .SelectMany(r => r.Values).DefaultIfEmpty(double.NaN).Average()))
                .ToList();

            Func<IEnumerable<double>, double> reduce = mapType switch
            {
                DaylightTemporalMapType.MinimumHourly or DaylightTemporalMapType.MinimumHourlyPerMonth or DaylightTemporalMapType.MinimumDaily => Enumerable.Min,
                DaylightTemporalMapType.MaximumHourly or DaylightTemporalMapType.MaximumHourlyPerMonth or DaylightTemporalMapType.MaximumDaily => Enumerable.Max,
                _ => Enumerable.Average,
            };
            ImmutableArray<double> Row(Func<DaylightSample, int> bucket, int count, Func<DaylightSample, bool> include) =>
                Enumerable.Range(0, count).Select(b => samples.Where(s => include(s.sample) && bucket(s.sample) == b).Select(s => s.value).ToList())
                    .Select(values => values.Count == 0 ? double.NaN : reduce(values)).ToImmutableArray();
            int Hour(DaylightSample s) => s.TimeValue(TimeType.HourOfDay);

            Values = mapType switch
            {
                DaylightTemporalMapType.AverageHourly or DaylightTemporalMapType.MinimumHourly or DaylightTemporalMapType.MaximumHourly =>
                    [Row(Hour, 24, s => true)],
                DaylightTemporalMapType.AverageHourlyPerMonth or DaylightTemporalMapType.MinimumHourlyPerMonth or DaylightTemporalMapType.MaximumHourlyPerMonth =>
                    Enumerable.Range(1, 12).Select(m => Row(Hour, 24, s => s.TimeValue(TimeType.Month) == m)).ToImmutableArray(),
                DaylightTemporalMapType.AverageDaily or DaylightTemporalMapType.MinimumDaily or DaylightTemporalMapType.MaximumDaily =>
                    [Row(s => s.TimeValue(TimeType.DayOfYear) - 1, 365, s => true)],
                _ => ImmutableArray<ImmutableArray<double>>.Empty,
            };
        }

        public DaylightTemporalMapType MapType { get; }

        public Definition? Definition { get; }

        public ImmutableArray<ImmutableArray<double>> Values { get; }
    }
}
