/*
 * Places a luminaire definition in the scene through a transform, together with optional surface
 * geometry. The With methods copy the instance memberwise, clear the cached sources and then set
 * one field on the copy. TransformedSources lazily maps each source of the definition into
 * instance space by combining the instance's transform with that source's own transform, and
 * caches the result. The definition, transform and geometry are serialized, but the cache is not,
 * so it rebuilds on first read.
 */
namespace Valrefen.Core
{
    using System.Collections.Generic;
    using System.Collections.Immutable;
    using System.ComponentModel;
    using System.Linq;
    using System.Runtime.Serialization;
    using Valrefen.Core.Photometry;

    /// <summary>
    /// An immutable collection of luminaire geometry and photometry, in their current positions.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LuminaireInstance
    {
        [DataMember(Name = "Definition")]
        private LuminaireDefinition _Definition;

        [DataMember(Name = "Transform")]
        private Transform3 _Transform;

        [DataMember(Name = "Geometry")]
        private ImmutableArray<ISurfaceGeometry> _Geometry;

        /// <summary>
        /// Cache for TransformedSources. The default value means it has not been computed yet.
        /// </summary>
        private ImmutableArray<SourceInstance> _TransformedSources;

        public LuminaireInstance(LuminaireDefinition definition, Transform3 transform)
            : this(definition, transform, null)
        {
        }

        public LuminaireInstance(LuminaireDefinition definition, Transform3 transform, IEnumerable<ISurfaceGeometry> geometry)
        {
            _Definition = definition;
            _Transform = transform;
            _Geometry = geometry.EmptyIfNullValrefen().ToImmutableArray();
        }

        /// <summary>
        /// Makes a shallow memberwise copy of the current instance, and then assigns the copy with the specified action.
        /// </summary>
        private LuminaireInstance ShallowCopyWith(System.Action<LuminaireInstance> action)
        {
            var copy = (LuminaireInstance)this.MemberwiseClone();
            // The clone would otherwise carry sources computed from the old definition or
            // transform.
            copy._TransformedSources = default(ImmutableArray<SourceInstance>);
            action(copy);
            return copy;
        }

        public LuminaireDefinition Definition
        {
            get { return _Definition; }
        }

        public LuminaireInstance WithDefinition(LuminaireDefinition value)
        {
            return ShallowCopyWith(copy =>
            {
                copy._Definition = value;
            });
        }

        public Transform3 Transform
        {
            get { return _Transform; }
        }

        public LuminaireInstance WithTransform(Transform3 value)
        {
            return ShallowCopyWith(copy =>
            {
                copy._Transform = value;
            });
        }

        public ImmutableArray<ISurfaceGeometry> Geometry
        {
            get { return _Geometry; }
        }

        public LuminaireInstance WithGeometry(ImmutableArray<ISurfaceGeometry> value)
        {
            return ShallowCopyWith(copy =>
            {
                copy._Geometry = value;
            });
        }

        public ImmutableArray<SourceInstance> TransformedSources
        {
            get
            {
                // An empty result also counts as not computed, so a definition with no sources
                // rebuilds its empty array on each read.
                if (!_TransformedSources.IsDefaultOrEmpty)
                {
                    return _TransformedSources;
                }
                // Each source keeps its own transform, combined with this instance's Transform
                // through PostMultiply, so moving the instance moves every source with it.
                return _TransformedSources = Definition.Sources.Select(s => s.WithTransform(this.Transform.PostMultiply(s.Transform))).ToImmutableArray();
            }
        }
    }
}
