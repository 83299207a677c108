/*
 * Pairs calculation-point options with observer options for one metric. RoadwayStandard maps each
 * metric to one of these, and RoadwayDefinition groups metrics whose options are equal so they
 * share series. That grouping depends on the memberwise Equals and the cached GetHashCode below.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class RoadwayOptions : IEquatable<RoadwayOptions>
    {
        public RoadwayOptions(RoadwayCalcPointsOptions calcPoints, RoadwayObserverOptions observer)
        {
            _CalcPoints = calcPoints;
            _Observer = observer;
        }

        /// <summary>
        /// Serialized as "CalcPointsOptions"; its AcrossRoadway and AlongRoadway parts feed the row
        /// lines and the along-lane positions.
        /// </summary>
        [DataMember(Name = "CalcPointsOptions")]
        private RoadwayCalcPointsOptions _CalcPoints;

        /// <summary>
        /// Serialized as "ObserverOptions"; one set of observer settings applies to every metric in
        /// the group.
        /// </summary>
        [DataMember(Name = "ObserverOptions")]
        private RoadwayObserverOptions _Observer;

        public RoadwayCalcPointsOptions CalcPoints => _CalcPoints;

        public RoadwayObserverOptions Observer => _Observer;

        #region IEquatable implementation
        public override bool Equals(object other) => ReferenceEquals(this, other) || (other != null && GetType() == other.GetType() && Equals((RoadwayOptions)other));
        /// <summary>
        /// Two metrics land in one series group exactly when this returns true for their options.
        /// </summary>
        public bool Equals(RoadwayOptions other)
        {
            if (other is null)
            {
                return false;
            }
            var comparer = new MemberwiseSingleObjectComparer();
            if (!comparer.Equals(_CalcPoints, other._CalcPoints))
            {
                return false;
            }
            if (!comparer.Equals(_Observer, other._Observer))
            {
                return false;
            }
            return true;
        }

        private int? _hashCodeCache;
        /// <summary>
        /// A null member hashes as 0, so partly filled options can still be used as grouping keys.
        /// </summary>
        public override int GetHashCode() => _hashCodeCache ?? (_hashCodeCache = HashCodeCreator.Create(_CalcPoints?.GetHashCode() ?? 0, _Observer?.GetHashCode() ?? 0)).Value;
        #endregion IEquatable implementation
    }
}
