using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// Statistics of the values of calc-point results: count, average, extremes and their
    /// ratios, points in range, spread, uniformity gradient and the spatial statistic. A ratio
    /// with a zero denominator is NaN; with no values the average and extremes are 0.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class Statistics
    {
        public Statistics()
            : this(Enumerable.Empty<SeriesResult>())
        {
        }

        public Statistics(SeriesResult result)
            : this(new[] { result })
        {
        }

        public Statistics(IEnumerable<SeriesResult> results)
            : this(results, null, null)
        {
        }

        /// <summary>
        /// The series, when given, pair up with the results by position and place their values
        /// for the uniformity gradient.
        /// </summary>
        public Statistics(IEnumerable<SeriesResult> results, IEnumerable<Series>? series, StatisticsOptions? options)
        {
            Results = results.EmptyIfNullValrefen().ToImmutableArray();
            Series = series.EmptyIfNullValrefen().ToImmutableArray();
            Options = options;
            var values = Results.SelectMany(r => r.Values).ToList();
            _SpatialValues = options?.SpatialValuesTransform is { } transform ? values.Select(transform).ToImmutableArray() : default;
            Calculate(values, values.Count);
        }

        /// <summary>
        /// Statistics of a number of points without values, such as points not yet calculated.
        /// </summary>
        public Statistics(int count, StatisticsOptions? options)
            : this(Enumerable.Empty<SeriesResult>(), null, options)
        {
            Count = count;
            PointsInRangeFraction = count == 0 ? double.NaN : 0;
        }

        /// <summary>
        /// Combines several statistics as if taken over all of their points at once; the options
        /// of the first apply.
        /// </summary>
        public Statistics(IEnumerable<Statistics> statistics)
        {
            var parts = statistics.ToList();
            Results = parts.SelectMany(s => s.Results).ToImmutableArray();
            Series = parts.SelectMany(s => s.Series).ToImmutableArray();
            Options = parts.Select(s => s.Options).FirstOrDefault(o => o != null);
            _SpatialValues = parts.Any(s => s._SpatialValues.IsDefault) ? default : parts.SelectMany(s => s._SpatialValues).ToImmutableArray();
            var values = Results.SelectMany(r => r.Values).ToList();
            Calculate(values, values.Count);
        }

        private void Calculate(List<double> values, int count)
        {
            Count = count;
            if (values.Count > 0)
            {
                Average = values.Average();
                Minimum = values.Min();
                Maximum = values.Max();
                StandardDeviation = Math.Sqrt(values.Sum(v => (v - Average) * (v - Average)) / values.Count);
            }
            // Both ends of the range count as in range.
            PointsInRange = values.Count(v => v >= RangeMinimum && v <= RangeMaximum);
            PointsInRangeFraction = PointsInRange / (double)Count;
        }

        private static double Ratio(double numerator, double denominator) => denominator == 0 ? double.NaN : numerator / denominator;

        /// <summary>
        /// The names of the definitions the results belong to.
        /// </summary>
        public string Name => string.Join(", ", Results.Select(r => r.DefinitionName).Where(n => !string.IsNullOrEmpty(n)).Distinct());

        public ImmutableArray<SeriesResult> Results { get; }

        public ImmutableArray<Series> Series { get; }

        public StatisticsOptions? Options { get; }

        [DataMember] public int Count { get; private set; }

        public bool IsEmpty() => Count == 0;

        [DataMember] public double Average { get; private set; }

        [DataMember] public double Minimum { get; private set; }

        [DataMember] public double Maximum { get; private set; }

        public double AverageToMinimumRatio => Ratio(Average, Minimum);

        public double MaximumToMinimumRatio => Ratio(Maximum, Minimum);

        public double MaximumToAverageRatio => Ratio(Maximum, Average);

        public double MinimumToAverageRatio => Ratio(Minimum, Average);

        public double MinimumToMaximumRatio => Ratio(Minimum, Maximum);

        public double AverageToMaximumRatio => Ratio(Average, Maximum);

        public double RangeMinimum => Options?.PointsInRangeMinimum ?? 0;

        public double RangeMaximum => Options?.PointsInRangeMaximum ?? 0;

        [DataMember] public int PointsInRange { get; private set; }

        [DataMember] public double PointsInRangeFraction { get; private set; }

        /// <summary>
        /// Population standard deviation.
        /// </summary>
        [DataMember] public double StandardDeviation { get; private set; }

        public double CoefficientOfVariation => Ratio(StandardDeviation, Average);

        /// <summary>
        /// The largest ratio between the values of neighbouring points, referred to the
        /// options' reference distance: a ratio r over a distance d counts as r^(reference / d).
        /// 1 when no two points are neighbours or no options are given.
        /// </summary>
        public double MaximumUniformityGradient => _MaximumUniformityGradient ??= CalculateMaximumUniformityGradient();

        /// <summary>
        /// The options' aggregate of the scored values, such as the fraction of points that meet
        /// a daylight autonomy target; NaN without a scoring.
        /// </summary>
        public double Spatial => _SpatialValues.IsDefault || Options?.SpatialValuesAggregator is not { } aggregate ? double.NaN
            : _SpatialValues.Length == 0 ? 0 : aggregate(_SpatialValues);

        public double Value(StatisticType statistic)
        {
            switch (statistic)
            {
                case StatisticType.Count: return Count;
                case StatisticType.Average: return Average;
                case StatisticType.Maximum: return Maximum;
                case StatisticType.Minimum: return Minimum;
                case StatisticType.AverageToMinimumRatio: return AverageToMinimumRatio;
                case StatisticType.MaximumToMinimumRatio: return MaximumToMinimumRatio;
                case StatisticType.MaximumToAverageRatio: return MaximumToAverageRatio;
                case StatisticType.MinimumToAverageRatio: return MinimumToAverageRatio;
                case StatisticType.MinimumToMaximumRatio: return MinimumToMaximumRatio;
                case StatisticType.AverageToMaximumRatio: return AverageToMaximumRatio;
                case StatisticType.RangeMinimum: return RangeMinimum;
                case StatisticType.RangeMaximum: return RangeMaximum;
                case StatisticType.PointsInRange: return PointsInRange;
                case StatisticType.StandardDeviation: return StandardDeviation;
                case StatisticType.CoefficientOfVariation: return CoefficientOfVariation;
                case StatisticType.MaximumUniformityGradient: return MaximumUniformityGradient;
                case StatisticType.Spatial: return Spatial;
                default: return double.NaN;
            }
        }

        private double CalculateMaximumUniformityGradient()
        {
            var reference = Options?.UniformityGradientReferenceDistance ?? 0;
            var radius = reference * (Options?.UniformityGradientReferenceRadius ?? 0);
            double maximum = 1;
            if (radius <= 0)
                return maximum;
            foreach (var (result, series) in Results.Zip(Series, (r, s) => (r, s)))
            {
                var positions = series.Positions;
                var count = Math.Min(positions.Length, result.Values.Length);
                // Points are binned into cubes of the neighbour radius, so each point only meets
                // the points of its own and the adjacent cubes.
                (long, long, long) Cell(Vector3 p) => ((long)Math.Floor(p.X / radius), (long)Math.Floor(p.Y / radius), (long)Math.Floor(p.Z / radius));
                var cells = Enumerable.Range(0, count).ToLookup(i => Cell(positions[i]));
                for (int i = 0; i < count; i++)
                {
                    var (x, y, z) = Cell(positions[i]);
                    for (long dx = -1; dx <= 1; dx++)
                        for (long dy = -1; dy <= 1; dy++)
                            for (long dz = -1; dz <= 1; dz++)
                                foreach (var j in cells[(x + dx, y + dy, z + dz)])
                                {
                                    if (j <= i)
                                        continue;
                                    var distance = (positions[j] - positions[i]).Magnitude();
                                    double low = Math.Min(result.Values[i], result.Values[j]), high = Math.Max(result.Values[i], result.Values[j]);
                                    if (distance > 0 && distance <= radius && low > 0)
                                        maximum = Math.Max(maximum, Math.Pow(high / low, reference / distance));
                                }
                }
            }
            return maximum;
        }

        private readonly ImmutableArray<double> _SpatialValues;

        private double? _MaximumUniformityGradient;
    }
}
