/*
 * Describes a luminaire's input wattage, per-source color factors and a ray-tracing flag as an
 * immutable value. Values change only through With methods that clone the object. A
 * deserialization hook replaces a default color factor array with an empty one, which the
 * constructor does for constructed instances.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;
using Valrefen.Core;

namespace Valrefen.Helios
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LuminaireLayoutAssistantLuminaireDefinition : IEquatable<LuminaireLayoutAssistantLuminaireDefinition>
    {
        /// <summary>
        /// Gives zero input watts, an empty color factor array and the direct illumination
        /// ray-tracing flag set to false.
        /// </summary>
        public LuminaireLayoutAssistantLuminaireDefinition() :this(
            inputWatts: 0,
            sourceColorFactors: null,
            raytraceDirectIllumination: false)
        {

        }

        public LuminaireLayoutAssistantLuminaireDefinition(double inputWatts, IEnumerable<Color4> sourceColorFactors, bool raytraceDirectIllumination)
        {
            _InputWatts = inputWatts;
            // Passing through ToImmutableArray means a constructed instance never holds a default
            // ImmutableArray, whose members mostly throw when used.
            _SourceColorFactors = sourceColorFactors.EmptyIfNullValrefen().ToImmutableArray();
            _RaytraceDirectIllumination = raytraceDirectIllumination;
        }

        /// <summary>
        /// MemberwiseClone copies the color factor array struct, which points at the same immutable
        /// storage, so the clone and the original share it. The cached hash is then cleared so the
        /// clone recomputes its own.
        /// </summary>
        private LuminaireLayoutAssistantLuminaireDefinition ShallowCopyWith(Action<LuminaireLayoutAssistantLuminaireDefinition> action)
        {
            var copy = (LuminaireLayoutAssistantLuminaireDefinition)MemberwiseClone();
            copy._hashCodeCache = null;
            action(copy);
            return copy;
        }
        
        [DataMember(Name = nameof(InputWatts))]
        private double _InputWatts;
        public double InputWatts => _InputWatts;
        public LuminaireLayoutAssistantLuminaireDefinition WithInputWatts(double value) => ShallowCopyWith(copy => copy._InputWatts = value);

        /// <summary>
        /// The serializer does not run the constructor, so absent color factors are made an empty
        /// array after deserialization.
        /// </summary>
        [DataMember(Name = nameof(SourceColorFactors))]
        private ImmutableArray<Color4> _SourceColorFactors;

        [OnDeserialized]
        private void OnDeserialized(StreamingContext context)
        {
            _SourceColorFactors = _SourceColorFactors.IsDefault ? ImmutableArray<Color4>.Empty : _SourceColorFactors;
        }

        public ImmutableArray<Color4> SourceColorFactors => _SourceColorFactors;
        /// <summary>
        /// Stores the value as given, so passing default(ImmutableArray&lt;Color4&gt;) brings back
        /// the default state that the constructor and OnDeserialized avoid.
        /// </summary>
        public LuminaireLayoutAssistantLuminaireDefinition WithSourceColorFactors(ImmutableArray<Color4> value) => ShallowCopyWith(copy => copy._SourceColorFactors = value);
        
        [DataMember(Name = nameof(RaytraceDirectIllumination))]
        private bool _RaytraceDirectIllumination;
        public bool RaytraceDirectIllumination => _RaytraceDirectIllumination;
        public LuminaireLayoutAssistantLuminaireDefinition WithRaytraceDirectIllumination(bool value) => ShallowCopyWith(copy => copy._RaytraceDirectIllumination = value);

        public bool Equals(LuminaireLayoutAssistantLuminaireDefinition other)
        {
            if (ReferenceEquals(this, other))
                return true;
            if (other is null)
                return false;

            var comparer = new MemberwiseSingleObjectComparer();
            return comparer.Equals(_InputWatts, other._InputWatts)
                && comparer.Equals(_SourceColorFactors, other._SourceColorFactors)
                && comparer.Equals(_RaytraceDirectIllumination, other._RaytraceDirectIllumination);
        }

        public override bool Equals(object obj) => Equals(obj as LuminaireLayoutAssistantLuminaireDefinition);

        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache.HasValue)
                return _hashCodeCache.Value;

            // SourceColorFactors is not part of the hash, so definitions that differ only in their
            // color factors share a hash and are separated by Equals.
            var hashCode = HashCodeCreator.Create(
                _InputWatts.GetHashCode(),
                _RaytraceDirectIllumination.GetHashCode());

            _hashCodeCache = hashCode;
            return hashCode;
        }
    }
}
