/*
 * Describes where an observer stands relative to a roadway: whether there is one per roadway, per
 * lane or per row, its height, and its across and along positions. RoadwayDefinition switches on
 * LocationType and builds each observer's point from Across, Along and HeightAboveRoadway.
 * Equality compares all four members, with the hash cached after the first call.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayObserverOptions : IEquatable<RoadwayObserverOptions>
    {
        public RoadwayObserverOptions(ObserverRoadwayLocationType locationType, double heightAboveRoadway, ObserverAcrossRoadwayOptions across, ObserverAlongRoadwayOptions along)
        {
            _LocationType = locationType;
            _HeightAboveRoadway = heightAboveRoadway;
            _Across = across;
            _Along = along;
        }

        /// <summary>
        /// Serialized under the name "Location"; RoadwayDefinition uses it to pick one observer per
        /// roadway, per lane or per row, or none.
        /// </summary>
        [DataMember(Name = "Location")]
        private readonly ObserverRoadwayLocationType _LocationType;

        /// <summary>
        /// Added along the upward axis of the observer frame, so the result is height above the
        /// segment's start point.
        /// </summary>
        [DataMember(Name = "HeightAboveRoadway")]
        private double _HeightAboveRoadway;

        /// <summary>
        /// Selects either a fraction of the width or an absolute distance, each measured from the
        /// edge at −width/2.
        /// </summary>
        [DataMember(Name = "Across")]
        private ObserverAcrossRoadwayOptions _Across;

        /// <summary>
        /// The along mode decides both the distance behind the start point and which Observer
        /// factory is used.
        /// </summary>
        [DataMember(Name = "Along")]
        private ObserverAlongRoadwayOptions _Along;

        public ObserverRoadwayLocationType LocationType => _LocationType;

        public double HeightAboveRoadway => _HeightAboveRoadway;

        public ObserverAcrossRoadwayOptions Across => _Across;

        public ObserverAlongRoadwayOptions Along => _Along;

        #region IEquatable implementation
        public override bool Equals(object other) => ReferenceEquals(this, other) || (other != null && GetType() == other.GetType() && Equals((RoadwayObserverOptions)other));
        public bool Equals(RoadwayObserverOptions other)
        {
            if (other is null)
            {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_LocationType, other._LocationType))
            {
                return false;
            }
            if (!comparer.Equals(_HeightAboveRoadway, other._HeightAboveRoadway))
            {
                return false;
            }
            if (!comparer.Equals(_Across, other._Across))
            {
                return false;
            }
            if (!comparer.Equals(_Along, other._Along))
            {
                return false;
            }
            return true;
        }

        private int? _hashCodeCache;
        /// <summary>
        /// A null Across or Along hashes as 0, so options with missing sub-options can still be
        /// hashed.
        /// </summary>
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(_LocationType.GetHashCode(), _HeightAboveRoadway.GetHashCode(), _Across?.GetHashCode() ?? 0, _Along?.GetHashCode() ?? 0)).Value;
        #endregion IEquatable implementation
    }
}
