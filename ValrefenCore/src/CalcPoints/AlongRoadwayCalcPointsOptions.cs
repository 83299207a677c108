/*
 * Holds the settings for placing calculation points along a roadway: a spacing mode,
 * specified-spacing options, and dynamic spacing options used per luminaire cycle. Values are set
 * once in the constructor and read through properties, while serialization uses the private
 * DataMember fields. Equality checks the mode and both option objects in order, and the hash is
 * built once from the same three values and cached.
 */
using Valrefen.Core.Serialization;
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.CalcPoints
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class AlongRoadwayCalcPointsOptions : IEquatable<AlongRoadwayCalcPointsOptions>
    {
        public AlongRoadwayCalcPointsOptions(
            AlongRoadwayPointsSpacingMode mode,
            RoadwaySpecifiedSpacingOptions specifiedSpacingOptions,
            RoadwayDynamicSpacingOptions perLuminaireCycleSpacingOptions)
        {
            _Mode = mode;
            _SpecifiedSpacingOptions = specifiedSpacingOptions;
            _PerLuminaireCycleSpacingOptions = perLuminaireCycleSpacingOptions;
        }

        /// <summary>
        /// Serialized under these names, so renaming a field is fine but changing a Name changes
        /// the stored format.
        /// </summary>
        [DataMember(Name = "Mode")]
        private AlongRoadwayPointsSpacingMode _Mode;
        [DataMember(Name = "SpecifiedSpacingOptions")]
        private RoadwaySpecifiedSpacingOptions _SpecifiedSpacingOptions;
        [DataMember(Name = "PerLuminaireCycleSpacingOptions")]
        private RoadwayDynamicSpacingOptions _PerLuminaireCycleSpacingOptions;

        public AlongRoadwayPointsSpacingMode Mode => _Mode;
        public RoadwaySpecifiedSpacingOptions SpecifiedSpacingOptions => _SpecifiedSpacingOptions;
        public RoadwayDynamicSpacingOptions PerLuminaireCycleSpacingOptions => _PerLuminaireCycleSpacingOptions;

        #region Equality
        public override Boolean Equals(Object? other)
        {
            if (this == other) { return true; }
            if (other is null) { return false; }
            // Only an object of exactly this runtime type can compare equal; anything else,
            // including a subclass, returns false.
            if (other.GetType() != GetType()) { return false; }
            return Equals((AlongRoadwayCalcPointsOptions)other);
        }

        public Boolean Equals(AlongRoadwayCalcPointsOptions? other)
        {
            if (other is null) { return false; }
            var comparer = new MemberwiseSingleObjectComparer();

            // The mode is compared first, then the two option objects, and the first difference
            // ends the check.
            if (!comparer.Equals(_Mode, other._Mode)) { return false; }

            if (!comparer.Equals(_SpecifiedSpacingOptions, other._SpecifiedSpacingOptions)) { return false; }
            if (!comparer.Equals(_PerLuminaireCycleSpacingOptions, other._PerLuminaireCycleSpacingOptions)) { return false; }

            return true;
        }

        private Int32? _hashCodeCache;
        public override int GetHashCode()
        {
            if (_hashCodeCache != null) { return (Int32)_hashCodeCache; }

            // Cached after the first call; a null option object adds 0 instead of throwing.
            _hashCodeCache = HashCodeCreator.Create(
                _Mode.GetHashCode(),
                _SpecifiedSpacingOptions?.GetHashCode() ?? 0,
                _PerLuminaireCycleSpacingOptions?.GetHashCode() ?? 0
                );
            return (Int32)_hashCodeCache;
        }
        #endregion
    }
}
