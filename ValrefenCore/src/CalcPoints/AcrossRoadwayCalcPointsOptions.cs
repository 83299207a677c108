/*
 * Holds the settings for placing calculation points across a roadway: a spacing mode, a per-lane
 * mode, and three option objects for specified, per-lane static and per-lane dynamic spacing. The
 * constructor stores all five values and the read-only properties expose them, while serialization
 * goes through the private DataMember fields. Equality compares the five fields in turn, and the
 * hash code is computed once from the same fields and then reused.
 */
using Valrefen.Core.Serialization;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class AcrossRoadwayCalcPointsOptions : IEquatable<AcrossRoadwayCalcPointsOptions>
    {
        public AcrossRoadwayCalcPointsOptions(
            AcrossRoadwayPointsSpacingMode mode,
            AcrossRoadwayPointsSpacingPerLaneMode perLaneMode,
            RoadwaySpecifiedSpacingOptions specifiedSpacingOptions,
            AcrossRoadwayPerLaneStaticSpacingOptions perLaneStaticSpacingOptions,
            RoadwayDynamicSpacingOptions perLaneDynamicSpacingOptions)
        {
            _Mode = mode;
            _PerLaneMode = perLaneMode;
            _SpecifiedSpacingOptions = specifiedSpacingOptions;
            _PerLaneStaticSpacingOptions = perLaneStaticSpacingOptions;
            _PerLaneDynamicSpacingOptions = perLaneDynamicSpacingOptions;
        }

        /// <summary>
        /// The DataMember names fix the serialized element names, so a field can be renamed but
        /// changing a Name breaks reading stored data.
        /// </summary>
        [DataMember(Name = "Mode")]
        private AcrossRoadwayPointsSpacingMode _Mode;
        [DataMember(Name = "PerLaneMode")]
        private AcrossRoadwayPointsSpacingPerLaneMode _PerLaneMode;
        [DataMember(Name = "SpecifiedSpacingOptions")]
        private RoadwaySpecifiedSpacingOptions _SpecifiedSpacingOptions;
        [DataMember(Name = "PerLaneStaticSpacingOptions")]
        private AcrossRoadwayPerLaneStaticSpacingOptions _PerLaneStaticSpacingOptions;
        [DataMember(Name = "PerLaneDynamicSpacingOptions")]
        private RoadwayDynamicSpacingOptions _PerLaneDynamicSpacingOptions;

        public AcrossRoadwayPointsSpacingMode Mode => _Mode;
        public AcrossRoadwayPointsSpacingPerLaneMode PerLaneMode => _PerLaneMode;
        public RoadwaySpecifiedSpacingOptions SpecifiedSpacingOptions => _SpecifiedSpacingOptions;
        public AcrossRoadwayPerLaneStaticSpacingOptions PerLaneStaticSpacingOptions => _PerLaneStaticSpacingOptions;
        public RoadwayDynamicSpacingOptions PerLaneDynamicSpacingOptions => _PerLaneDynamicSpacingOptions;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            // The class has no == overload, so this is a reference check and serves as a shortcut
            // before the field comparison.
            if (this == other) { return true; }
            if (other is null) { return false; }
            // Requiring the exact runtime type means a subclass instance never equals a base
            // instance, which keeps Equals symmetric.
            if (other.GetType() != GetType()) { return false; }
            return Equals((AcrossRoadwayCalcPointsOptions)other);
        }

        public Boolean Equals(AcrossRoadwayCalcPointsOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            // Fields are checked in declaration order, and the first mismatch returns false.
            if (!comparer.Equals(_Mode, other._Mode)) { return false; }
            if (!comparer.Equals(_PerLaneMode, other._PerLaneMode)) { return false; }

            if (!comparer.Equals(_SpecifiedSpacingOptions, other._SpecifiedSpacingOptions)) { return false; }
            if (!comparer.Equals(_PerLaneStaticSpacingOptions, other._PerLaneStaticSpacingOptions)) { return false; }
            if (!comparer.Equals(_PerLaneDynamicSpacingOptions, other._PerLaneDynamicSpacingOptions)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // The hash is computed on the first call and cached in a field that is not a
            // DataMember, so a deserialized copy computes it afresh; a null option object
            // contributes 0.
            _hashCodeCache = HashCodeCreator.Create(
                _Mode.GetHashCode(),
                _PerLaneMode.GetHashCode(),
                _SpecifiedSpacingOptions?.GetHashCode() ?? 0,
                _PerLaneStaticSpacingOptions?.GetHashCode() ?? 0,
                _PerLaneDynamicSpacingOptions?.GetHashCode() ?? 0
                );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
