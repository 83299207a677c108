/*
 * A named roadway standard: general options, a per-metric RoadwayOptions map and calculation
 * parameters. RoadwayDefinition groups MetricOptions into series and passes CalculationParameters
 * through. Null maps become empty immutable dictionaries in the constructor. Equality compares all
 * four members, while the cached hash uses only Name and Options.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayStandard : IEquatable<RoadwayStandard>
    {
        public RoadwayStandard(string name, RoadwayStandardOptions options, Dictionary<Metric, RoadwayOptions> metricOptions, Dictionary<CalculationParameter, string> calculationParameters)
        {
            _Name = name;
            _Options = options;
            // Both maps are copied into immutable dictionaries, so later changes to the caller's
            // dictionaries do not reach this object.
            _MetricOptions = (metricOptions ?? new Dictionary<Metric, RoadwayOptions>()).ToImmutableDictionary();
            _CalculationParameters = (calculationParameters ?? new Dictionary<CalculationParameter, string>()).ToImmutableDictionary();
        }

        [DataMember(Name = "Name")]
        private string _Name;

        [DataMember(Name = "Options")]
        private RoadwayStandardOptions _Options;

        /// <summary>
        /// Metrics whose options compare equal are grouped together and share series in
        /// RoadwayDefinition.
        /// </summary>
        [DataMember(Name = "MetricOptions")]
        private ImmutableDictionary<Metric, RoadwayOptions> _MetricOptions;

        [DataMember(Name = "CalculationParameters")]
        private ImmutableDictionary<CalculationParameter, string> _CalculationParameters;

        public string Name => _Name;

        public RoadwayStandardOptions Options => _Options;

        public ImmutableDictionary<Metric, RoadwayOptions> MetricOptions => _MetricOptions;

        public ImmutableDictionary<CalculationParameter, string> CalculationParameters => _CalculationParameters;

        #region IEquatable implementation
        public override bool Equals(object other) => ReferenceEquals(this, other) || (other != null && GetType() == other.GetType() && Equals((RoadwayStandard)other));
        public bool Equals(RoadwayStandard other)
        {
            if (other is null)
            {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Name, other._Name))
            {
                return false;
            }
            if (!comparer.Equals(_Options, other._Options))
            {
                return false;
            }
            if (!comparer.Equals(_MetricOptions, other._MetricOptions))
            {
                return false;
            }
            if (!comparer.Equals(_CalculationParameters, other._CalculationParameters))
            {
                return false;
            }
            return true;
        }

        private int? _hashCodeCache;
        /// <summary>
        /// Only Name and Options feed the hash. Objects that differ only in their maps share a
        /// hash, but equal objects still hash alike because Equals also compares those fields.
        /// </summary>
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(_Name?.GetHashCode() ?? 0, _Options?.GetHashCode() ?? 0)).Value;
        #endregion IEquatable implementation
    }
}
