/*
 * Wraps the list of calculation point rows for per-lane static spacing, stored as an immutable
 * array so the list cannot change after construction. Equality compares the row arrays, and the
 * hash code is a fixed value.
 */
using Valrefen.Core.Serialization;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class AcrossRoadwayPerLaneStaticSpacingOptions : IEquatable<AcrossRoadwayPerLaneStaticSpacingOptions>
    {
        public AcrossRoadwayPerLaneStaticSpacingOptions(
            IEnumerable<RoadwayCalcPointRow> rows)
        {
            // A null argument gives an empty array, so instances built through this constructor
            // always have a usable Rows array.
            _Rows = (rows ?? Enumerable.Empty<RoadwayCalcPointRow>()).ToImmutableArray();
        }

        [DataMember(Name = "Rows")]
        private ImmutableArray<RoadwayCalcPointRow> _Rows;

        public ImmutableArray<RoadwayCalcPointRow> Rows => _Rows;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            if (this == other) { return true; }
            if (other is null) { return false; }
            if (other.GetType() != GetType()) { return false; }
            return Equals((AcrossRoadwayPerLaneStaticSpacingOptions)other);
        }

        public Boolean Equals(AcrossRoadwayPerLaneStaticSpacingOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_Rows, other._Rows)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // Only the constant 0 feeds the hash, so every instance gets the same hash code, which
            // stays consistent with Equals whatever the rows hold.
            _hashCodeCache = HashCodeCreator.Create(
                0
                 );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
