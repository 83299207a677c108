/*
 * Pairs a texture id with a sampling mode as an immutable value that can be serialized as a data
 * contract. Equality rejects null and different runtime types, then compares both fields through
 * MemberwiseSingleObjectComparer, and the hash code combines the same two fields and is cached
 * after the first call.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class TextureOptions : IEquatable<TextureOptions>
    {
        [DataMember(Name = "TextureId")] private int _TextureId;
        [DataMember(Name = "SamplingMode")] private TextureSamplingMode _SamplingMode;

        /// <summary>
        /// Leaves TextureId at 0 and SamplingMode at its enum default.
        /// </summary>
        public TextureOptions() { }

        public TextureOptions(int textureId, TextureSamplingMode samplingMode)
        {
            _TextureId = textureId;
            _SamplingMode = samplingMode;
        }

        public int TextureId
        { get { return _TextureId; } }

        public TextureSamplingMode SamplingMode
        { get { return _SamplingMode; } }

        public override string ToString()
        { return $"{TextureId}, {SamplingMode}"; }

        public override bool Equals(object other)
        {
            // A reference check comes first; the runtime type check below keeps a derived instance
            // unequal to a base one.
            if (this == other)
            { return true; }
            if (other == null)
            { return false; }
            if (GetType() != other.GetType())
            { return false; }
            return Equals((TextureOptions)other);
        }

        public bool Equals(TextureOptions other)
        {
            if (other == null)
            { return false; }

            var comparer = new MemberwiseSingleObjectComparer();

            if (!comparer.Equals(_TextureId, other._TextureId))
            { return false; }

            if (!comparer.Equals(_SamplingMode, other._SamplingMode))
            { return false; }

            return true;
        }

        /// <summary>
        /// This is not serialized, and caching it holds because neither field changes after
        /// construction.
        /// </summary>
        private int? _hashCodeCache;

        public override int GetHashCode()
        {
            if (_hashCodeCache != null)
            { return _hashCodeCache.Value; }

            _hashCodeCache = HashCodeCreator.Create(
                _TextureId.GetHashCode(), _SamplingMode.GetHashCode());
            return _hashCodeCache.Value;
        }
    }
}
