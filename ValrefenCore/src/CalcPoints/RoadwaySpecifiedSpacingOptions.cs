/*
 * Holds the settings for fixed point spacing: the spacing and two factors that bound where the
 * first point may sit. RoadwayDefinition uses it for along-lane positions and for specified
 * across-lane rows. The points are centred between the ends, and the first one is shifted by half
 * a spacing if it falls outside the bounds. Equality is memberwise, with a cached hash.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwaySpecifiedSpacingOptions : IEquatable<RoadwaySpecifiedSpacingOptions>
    {
        public RoadwaySpecifiedSpacingOptions(double spacing, double minimumFirstColumnOffsetFactor, double maximumFirstColumnOffsetFactor)
        {
            _Spacing = spacing;
            _MinimumFirstColumnOffsetFactor = minimumFirstColumnOffsetFactor;
            _MaximumFirstColumnOffsetFactor = maximumFirstColumnOffsetFactor;
        }


        /// <summary>
        /// The step between points; the fixed spacing routine never changes it.
        /// </summary>
        [DataMember(Name = "Spacing")]
        private double _Spacing;

        /// <summary>
        /// The lower bound on the first point's offset, as a multiple of Spacing. For example, with
        /// spacing 3 and 0.2, an offset of 0.5 is below 0.6 and moves to 2.0.
        /// </summary>
        [DataMember(Name = "MinimumFirstColumnOffsetFactor")]
        private double _MinimumFirstColumnOffsetFactor;

        /// <summary>
        /// The upper bound on the first offset, as a multiple of Spacing, checked after the lower
        /// bound. If both factors are 0, no bounds apply at all.
        /// </summary>
        [DataMember(Name = "MaximumFirstColumnOffsetFactor")]
        private double _MaximumFirstColumnOffsetFactor;

        public double Spacing => _Spacing;

        public double MinimumFirstColumnOffsetFactor => _MinimumFirstColumnOffsetFactor;

        public double MaximumFirstColumnOffsetFactor => _MaximumFirstColumnOffsetFactor;

        #region IEquatable implementation
        public override bool Equals(object other) => ReferenceEquals(this, other) || (other != null && GetType() == other.GetType() && Equals((RoadwaySpecifiedSpacingOptions)other));
        public bool Equals(RoadwaySpecifiedSpacingOptions other)
        {
            if (other is null)
            {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_Spacing, other._Spacing))
            {
                return false;
            }
            if (!comparer.Equals(_MinimumFirstColumnOffsetFactor, other._MinimumFirstColumnOffsetFactor))
            {
                return false;
            }
            if (!comparer.Equals(_MaximumFirstColumnOffsetFactor, other._MaximumFirstColumnOffsetFactor))
            {
                return false;
            }
            return true;
        }

        private int? _hashCodeCache;
        /// <summary>
        /// Cached on first call; the cache relies on the fields staying as they were at that time.
        /// </summary>
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(_Spacing.GetHashCode(), _MinimumFirstColumnOffsetFactor.GetHashCode(), _MaximumFirstColumnOffsetFactor.GetHashCode())).Value;
        #endregion IEquatable implementation
    }
}
