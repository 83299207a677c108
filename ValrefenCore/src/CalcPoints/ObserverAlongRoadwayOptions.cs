/*
 * Holds the observer settings along the roadway: a position, a static distance, a dynamic distance
 * and a dynamic equation string. Values are set once in the constructor and serialized through the
 * private DataMember fields. Equality checks all four fields in order, and the hash combines them
 * on first request and caches the result.
 */
using Valrefen.Core.Serialization;
using System;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class ObserverAlongRoadwayOptions : IEquatable<ObserverAlongRoadwayOptions>
    {
        /// <summary>
        /// No validation is done here; values are stored exactly as passed.
        /// </summary>
        public ObserverAlongRoadwayOptions(ObserverPositionAlongRoadway position, Double staticDistance, Double dynamicDistance, String dynamicEquation)
        {
            _Position = position;
            _StaticDistance = staticDistance;
            _DynamicDistance = dynamicDistance;
            _DynamicEquation = dynamicEquation;
        }

        [DataMember(Name = "Position")]
        private readonly ObserverPositionAlongRoadway _Position;
        [DataMember(Name = "StaticDistance")]
        private Double _StaticDistance;
        [DataMember(Name = "DynamicDistance")]
        private Double _DynamicDistance;
        /// <summary>
        /// The equation is kept as an opaque string that nothing here parses or checks, and it may
        /// be null.
        /// </summary>
        [DataMember(Name = "DynamicEquation")]
        private readonly String _DynamicEquation;

        public ObserverPositionAlongRoadway Position => _Position;
        public Double StaticDistance => _StaticDistance;
        public Double DynamicDistance => _DynamicDistance;
        public String DynamicEquation => _DynamicEquation;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            if (this == other) { return true; }
            if (other is null) { return false; }
            if (other.GetType() != GetType()) { return false; }
            // Only an exact type match reaches the typed Equals.
            return Equals((ObserverAlongRoadwayOptions)other);
        }

        public Boolean Equals(ObserverAlongRoadwayOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_Position, other._Position)) { return false; }
            if (!comparer.Equals(_StaticDistance, other._StaticDistance)) { return false; }
            if (!comparer.Equals(_DynamicDistance, other._DynamicDistance)) { return false; }
            // The equation string is compared last, after the numeric fields.
            if (!comparer.Equals(_DynamicEquation, other._DynamicEquation)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // A null equation contributes 0, so two instances with null equations and equal other
            // fields hash alike.
            _hashCodeCache = HashCodeCreator.Create(
                _Position.GetHashCode(),
                _StaticDistance.GetHashCode(),
                _DynamicDistance.GetHashCode(),
                _DynamicEquation?.GetHashCode() ?? 0
                 );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
