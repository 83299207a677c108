/*
 * Pairs a source definition with a placement transform as an immutable value. The With methods
 * return member-wise copies with one field replaced, so the original instance never changes. Both
 * fields are saved through the data contract under the names Definition and Transform.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    /// <summary>
    /// A source definition placed by a transform, in its luminaire's frame or in the world.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class SourceInstance
    {
        /// <summary>
        /// Places the definition at the identity transform.
        /// </summary>
        public SourceInstance(SourceDefinition definition)
            : this(definition, Transform3.Identity)
        {
        }

        public SourceInstance(SourceDefinition definition, Transform3 transform)
        {
            _Definition = definition;
            _Transform = transform;
        }

        /// <summary>
        /// MemberwiseClone copies the reference to the definition, not the definition itself;
        /// action then changes one field on the copy only.
        /// </summary>
        private SourceInstance ShallowCopyWith(Action<SourceInstance> action)
        {
            var copy = (SourceInstance)MemberwiseClone();
            action(copy);
            return copy;
        }

        public SourceDefinition Definition => _Definition;

        public SourceInstance WithDefinition(SourceDefinition value) => ShallowCopyWith(copy => copy._Definition = value);

        public Transform3 Transform => _Transform;

        public SourceInstance WithTransform(Transform3 value) => ShallowCopyWith(copy => copy._Transform = value);

        [DataMember(Name = "Definition")]
        private SourceDefinition _Definition;

        [DataMember(Name = "Transform")]
        private Transform3 _Transform;
    }
}
