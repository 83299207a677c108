/*
 * Holds the criteria for a luminaire layout assistant as an immutable value: three Criterion
 * objects and a type that selects which of them the Criterion property returns. Changes go through
 * the With methods, each of which clones the object, sets one field on the clone and leaves the
 * original untouched. Equality compares the four fields memberwise, and the hash code is computed
 * once and cached per instance.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using Valrefen.Core;
using Valrefen.Core.CalcPoints;

namespace Valrefen.Helios
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LuminaireLayoutAssistantCriteria : IEquatable<LuminaireLayoutAssistantCriteria>
    {
        /// <summary>
        /// Leaves every field at its default, so the three criteria are null until they are set.
        /// </summary>
        public LuminaireLayoutAssistantCriteria()
        {
        }

        /// <summary>
        /// Builds the default set with LuminaireCount as the active type. The primary criterion
        /// averages the given metric in footcandles with no mode, the count criterion is a
        /// minimum-inclusive count of quantity, and the power density criterion is a
        /// maximum-inclusive maximum in watts per square foot; every numeric argument is zero.
        /// </summary>
        public LuminaireLayoutAssistantCriteria(Metric calculationMetric) : this(
            type: LuminaireLayoutAssistantCriterionType.LuminaireCount,
            primary: new(
                0,
                CriterionMode.None,
                StatisticType.Average,
                calculationMetric,
                Units.Footcandles,
                0,
                VarianceMode.RelativeInclusive),
            luminaireCount: new(
                0,
                CriterionMode.MinimumInclusive,
                StatisticType.Count,
                Metric.Quantity,
                Units.Unitless,
                0,
                VarianceMode.RelativeInclusive),
            lightingPowerDensity: new(
                0,
                CriterionMode.MaximumInclusive,
                StatisticType.Maximum,
                Metric.LightingPowerDensity,
                Units.WattsPerSquareFoot,
                0,
                VarianceMode.RelativeInclusive))
        {

        }

        public LuminaireLayoutAssistantCriteria(
            LuminaireLayoutAssistantCriterionType type,
            Criterion primary,
            Criterion luminaireCount,
            Criterion lightingPowerDensity)
        {
            _Type = type;
            _Primary = primary;
            _LuminaireCount = luminaireCount;
            _LightingPowerDensity = lightingPowerDensity;
        }

        /// <summary>
        /// Shared by every With method: MemberwiseClone copies all fields, the action then
        /// overwrites one, and the clone is returned. Criterion references are shared with the
        /// original, not duplicated.
        /// </summary>
        private LuminaireLayoutAssistantCriteria ShallowCopyWith(Action<LuminaireLayoutAssistantCriteria> action)
        {
            var copy = (LuminaireLayoutAssistantCriteria)MemberwiseClone();
            // The clone inherits any hash cached on the original, and the action may change a
            // field. Clearing the cache forces the clone to compute its own hash instead of
            // reporting the old object's value.
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }
        
        [DataMember(Name = nameof(Type))]
        private LuminaireLayoutAssistantCriterionType _Type;
        public LuminaireLayoutAssistantCriterionType Type => _Type;
        public LuminaireLayoutAssistantCriteria WithType(LuminaireLayoutAssistantCriterionType value) => ShallowCopyWith(copy => copy._Type = value);

        [DataMember(Name = nameof(Primary))]
        private Criterion _Primary;
        public Criterion Primary => _Primary;
        public LuminaireLayoutAssistantCriteria WithPrimary(Criterion value) => ShallowCopyWith(copy => copy._Primary = value);

        [DataMember(Name = nameof(LuminaireCount))]
        private Criterion _LuminaireCount;
        public Criterion LuminaireCount => _LuminaireCount;
        public LuminaireLayoutAssistantCriteria WithLuminaireCount(Criterion value) => ShallowCopyWith(copy => copy._LuminaireCount = value);

        [DataMember(Name = nameof(LightingPowerDensity))]
        private Criterion _LightingPowerDensity;
        public Criterion LightingPowerDensity => _LightingPowerDensity;
        public LuminaireLayoutAssistantCriteria WithLightingPowerDensity(Criterion value) => ShallowCopyWith(copy => copy._LightingPowerDensity = value);

        /// <summary>
        /// Maps Type to the matching criterion, for example Illumination returns Primary; any other
        /// Type value yields null, so callers must handle a null result.
        /// </summary>
        public Criterion Criterion => Type switch
            {
                LuminaireLayoutAssistantCriterionType.Illumination => Primary,
                LuminaireLayoutAssistantCriterionType.LuminaireCount => LuminaireCount,
                LuminaireLayoutAssistantCriterionType.LightingPowerDensity => LightingPowerDensity,
                _ => null,
            };

        public bool Equals(LuminaireLayoutAssistantCriteria other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_Type, other._Type)
                && comparer.Equals(_Primary, other._Primary)
                && comparer.Equals(_LuminaireCount, other._LuminaireCount)
                && comparer.Equals(_LightingPowerDensity, other._LightingPowerDensity);
        }

        public override bool Equals(object obj) => Equals(obj as LuminaireLayoutAssistantCriteria);

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // Null criteria contribute 0 to the combined hash. The result is kept in
            // _hashCodeCache, which is not a data member, so a deserialized instance starts with
            // an empty cache and computes the hash on first use.
            var hashCode = HashCodeCreator.Create(
                _Type.GetHashCode(),
                _Primary?.GetHashCode() ?? 0,
                _LuminaireCount?.GetHashCode() ?? 0,
                _LightingPowerDensity?.GetHashCode() ?? 0);

            _hashCodeCache = hashCode;
            return hashCode;
        }
    }
}
