/*
 * Holds the settings for dynamic point spacing: a maximum spacing, a minimum point count, and
 * start and end buffers given as multiples of the spacing. RoadwayDefinition reads these to lay
 * points across a lane, shrinking the spacing when too few points fit. Values are set in the
 * constructor or restored by DataContract serialization. Equality compares all four members, and
 * the hash code is computed once and cached.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayDynamicSpacingOptions : IEquatable<RoadwayDynamicSpacingOptions>
    {
        /// <summary>
        /// If fewer points than this fit at MaximumSpacing, the spacing is recomputed so that this
        /// many fit; 0 disables the check.
        /// </summary>
        [DataMember(Name = "MinimumPointsCount")]
        private int _MinimumPointsCount;

        /// <summary>
        /// Used as the starting spacing, so points are never farther apart than this unless the
        /// distance itself is shorter.
        /// </summary>
        [DataMember(Name = "MaximumSpacing")]
        private double _MaximumSpacing;

        /// <summary>
        /// The buffer before the first point is this factor times the spacing; for example, 0.5
        /// with spacing 2 leaves 1.
        /// </summary>
        [DataMember(Name = "StartBufferSpacingFactor")]
        private double _StartBufferSpacingFactor;

        [DataMember(Name = "EndBufferSpacingFactor")]
        private double _EndBufferSpacingFactor;

        public RoadwayDynamicSpacingOptions(int minimumPointsCount, double maximumSpacing, double startBufferSpacingFactor, double endBufferSpacingFactor)
        {
            _MinimumPointsCount = minimumPointsCount;
            _MaximumSpacing = maximumSpacing;
            _StartBufferSpacingFactor = startBufferSpacingFactor;
            _EndBufferSpacingFactor = endBufferSpacingFactor;
        }

        public int MinimumPointsCount => _MinimumPointsCount;
        public double MaximumSpacing => _MaximumSpacing;
        public double StartBufferSpacingFactor => _StartBufferSpacingFactor;
        public double EndBufferSpacingFactor => _EndBufferSpacingFactor;

        #region IEquatable implementation
        /// <summary>
        /// Only objects of exactly the same runtime type can be equal, so a subclass instance never
        /// equals a base instance.
        /// </summary>
        public override bool Equals(object other) => ReferenceEquals(this, other) || (other != null && GetType() == other.GetType() && Equals((RoadwayDynamicSpacingOptions)other));
        public bool Equals(RoadwayDynamicSpacingOptions other)
        {
            if (other is null)
            {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_MinimumPointsCount, other._MinimumPointsCount))
            {
                return false;
            }
            if (!comparer.Equals(_MaximumSpacing, other._MaximumSpacing))
            {
                return false;
            }
            if (!comparer.Equals(_StartBufferSpacingFactor, other._StartBufferSpacingFactor))
            {
                return false;
            }
            if (!comparer.Equals(_EndBufferSpacingFactor, other._EndBufferSpacingFactor))
            {
                return false;
            }
            return true;
        }

        private int? _hashCodeCache;
        /// <summary>
        /// Cached on first call and not serialized; the cache stays correct only while no field
        /// changes after the hash is first taken.
        /// </summary>
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(_MinimumPointsCount.GetHashCode(), _MaximumSpacing.GetHashCode(), _StartBufferSpacingFactor.GetHashCode(), _EndBufferSpacingFactor.GetHashCode())).Value;
        #endregion IEquatable implementation
    }
}
