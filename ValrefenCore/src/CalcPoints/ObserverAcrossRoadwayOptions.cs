/*
 * Holds where an observer stands across the roadway, plus a static and a dynamic distance. The
 * three values are set in the constructor and serialized through the private DataMember fields.
 * Equality compares position, then static distance, then dynamic distance, and the hash combines
 * the same three values once and caches the result.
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
    public class ObserverAcrossRoadwayOptions : IEquatable<ObserverAcrossRoadwayOptions>
    {
        public ObserverAcrossRoadwayOptions(ObserverPositionAcrossRoadway position, Double staticDistance, Double dynamicDistance)
        {
            _Position = position;
            _StaticDistance = staticDistance;
            _DynamicDistance = dynamicDistance;
        }

        /// <summary>
        /// DataContract deserialization writes this field even though it is readonly.
        /// </summary>
        [DataMember(Name = "Position")]
        private readonly ObserverPositionAcrossRoadway _Position;
        [DataMember(Name = "StaticDistance")]
        private Double _StaticDistance;
        [DataMember(Name = "DynamicDistance")]
        private Double _DynamicDistance;

        public ObserverPositionAcrossRoadway Position => _Position;
        public Double StaticDistance => _StaticDistance;
        public Double DynamicDistance => _DynamicDistance;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            if (this == other) { return true; }
            if (other is null) { return false; }
            // A different runtime type, including a subclass, is never equal.
            if (other.GetType() != GetType()) { return false; }
            return Equals((ObserverAcrossRoadwayOptions)other);
        }

        public Boolean Equals(ObserverAcrossRoadwayOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_Position, other._Position)) { return false; }
            if (!comparer.Equals(_StaticDistance, other._StaticDistance)) { return false; }
            if (!comparer.Equals(_DynamicDistance, other._DynamicDistance)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // Computed once and cached; the cache is not a DataMember, so it is never serialized.
            _hashCodeCache = HashCodeCreator.Create(
                _Position.GetHashCode(),
                _StaticDistance.GetHashCode(),
                _DynamicDistance.GetHashCode()
                 );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
