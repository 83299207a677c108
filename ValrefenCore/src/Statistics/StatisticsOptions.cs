using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    /// <summary>
    /// What calc-point statistics need beyond the values: the range that counts as in range, the
    /// point spacing the uniformity gradient is referred to and, for spatial metrics, how each
    /// value is scored and how the scores are combined.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class StatisticsOptions
    {
        /// <summary>
        /// Points closer than uniformityGradientReferenceRadius times the reference distance are
        /// neighbours for the uniformity gradient; 1.5 takes in diagonal grid neighbours.
        /// </summary>
        public StatisticsOptions(double rangeMinimum, double rangeMaximum, double uniformityGradientReferenceDistance, double uniformityGradientReferenceRadius = 1.5)
        {
            _PointsInRangeMinimum = rangeMinimum;
            _PointsInRangeMaximum = rangeMaximum;
            _UniformityGradientReferenceDistance = uniformityGradientReferenceDistance;
            _UniformityGradientReferenceRadius = uniformityGradientReferenceRadius;
        }

        public StatisticsOptions(double rangeMinimum, double rangeMaximum, double uniformityGradientReferenceDistance,
            Func<double, double> spatialValuesTransform, Func<IEnumerable<double>, double> spatialValuesAggregator)
            : this(rangeMinimum, rangeMaximum, uniformityGradientReferenceDistance)
        {
            SpatialValuesTransform = spatialValuesTransform;
            SpatialValuesAggregator = spatialValuesAggregator;
        }

        public double PointsInRangeMinimum => _PointsInRangeMinimum;

        public double PointsInRangeMaximum => _PointsInRangeMaximum;

        public double UniformityGradientReferenceDistance => _UniformityGradientReferenceDistance;

        public double UniformityGradientReferenceRadius => _UniformityGradientReferenceRadius;

        /// <summary>
        /// Scores one point's value for the spatial statistic; not serialized.
        /// </summary>
        public Func<double, double>? SpatialValuesTransform { get; }

        /// <summary>
        /// Combines the scores into the spatial statistic; not serialized.
        /// </summary>
        public Func<IEnumerable<double>, double>? SpatialValuesAggregator { get; }

        [DataMember(Name = "PointsInRangeMinimum")]
        private double _PointsInRangeMinimum;

        [DataMember(Name = "PointsInRangeMaximum")]
        private double _PointsInRangeMaximum;

        [DataMember(Name = "UniformityGradientReferenceDistance")]
        private double _UniformityGradientReferenceDistance;

        [DataMember(Name = "UniformityGradientReferenceRadius")]
        private double _UniformityGradientReferenceRadius;
    }
}
