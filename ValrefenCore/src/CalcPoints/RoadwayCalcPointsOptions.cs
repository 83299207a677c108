/*
 * Combines the across-roadway and along-roadway calculation point options into one settings
 * object. Both parts are set in the constructor, exposed read-only and serialized through the
 * private DataMember fields. Equality compares the two parts through the comparer, and the hash is
 * built from their hash codes once and cached.
 */
using Valrefen.Core.Serialization;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayCalcPointsOptions : IEquatable<RoadwayCalcPointsOptions>
    {
        public RoadwayCalcPointsOptions(AcrossRoadwayCalcPointsOptions acrossRoadway, AlongRoadwayCalcPointsOptions alongRoadway)
        {
            _AcrossRoadway = acrossRoadway;
            _AlongRoadway = alongRoadway;
        }

        [DataMember(Name = "AcrossRoadway")]
        private AcrossRoadwayCalcPointsOptions _AcrossRoadway;
        [DataMember(Name = "AlongRoadway")]
        private AlongRoadwayCalcPointsOptions _AlongRoadway;

        public AcrossRoadwayCalcPointsOptions AcrossRoadway => _AcrossRoadway;
        public AlongRoadwayCalcPointsOptions AlongRoadway => _AlongRoadway;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            if (this == other) { return true; }
            if (other is null) { return false; }
            if (other.GetType() != GetType()) { return false; }
            return Equals((RoadwayCalcPointsOptions)other);
        }

        public Boolean Equals(RoadwayCalcPointsOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            // The across-roadway part is compared before the along-roadway part, and either
            // mismatch returns false.
            if (!comparer.Equals(_AcrossRoadway, other._AcrossRoadway)) { return false; }
            if (!comparer.Equals(_AlongRoadway, other._AlongRoadway)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // A null part adds 0; otherwise that part's own cached hash code is used, so each
            // nested options object is hashed only once.
            _hashCodeCache = HashCodeCreator.Create(
                _AcrossRoadway?.GetHashCode() ?? 0,
                _AlongRoadway?.GetHashCode() ?? 0
                 );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
