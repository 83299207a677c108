/*
 * Holds the luminaire cycle settings: a mode, a distance and a mounting-height factor. They are
 * stored once by the constructor and serialized through the private DataMember fields. Equality
 * compares the three values in turn, and the hash is computed from them on first request and then
 * cached.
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
    public class LuminaireCycleOptions : IEquatable<LuminaireCycleOptions>
    {
        public LuminaireCycleOptions(LuminaireCycleMode mode, Double distance, Double mountingHeightFactor)
        {
            _Mode = mode;
            _Distance = distance;
            _MountingHeightFactor = mountingHeightFactor;
        }

        [DataMember(Name = "Mode")]
        private LuminaireCycleMode _Mode;
        [DataMember(Name = "Distance")]
        private Double _Distance;
        [DataMember(Name = "MountingHeightFactor")]
        private Double _MountingHeightFactor;

        public LuminaireCycleMode Mode => _Mode;
        public Double Distance => _Distance;
        public Double MountingHeightFactor => _MountingHeightFactor;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            // There is no == overload here, so this is an identity check.
            if (this == other) { return true; }
            if (other is null) { return false; }
            if (other.GetType() != GetType()) { return false; }
            return Equals((LuminaireCycleOptions)other);
        }

        public Boolean Equals(LuminaireCycleOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_Mode, other._Mode)) { return false; }
            // The doubles are compared through MemberwiseSingleObjectComparer rather than ==, so
            // whatever rule it applies to doubles decides equality.
            if (!comparer.Equals(_Distance, other._Distance)) { return false; }
            if (!comparer.Equals(_MountingHeightFactor, other._MountingHeightFactor)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // Cached in a field that is not serialized, so a deserialized copy recomputes the hash
            // on its first call.
            _hashCodeCache = HashCodeCreator.Create(
                _Mode.GetHashCode(),
                _Distance.GetHashCode(),
                _MountingHeightFactor.GetHashCode()
                 );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
