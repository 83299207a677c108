/*
 * Pairs an entity definition with a placement transform as an immutable data-contract value. The
 * constructor stores both arguments unchanged and the read-only properties return them.
 */
using System.Runtime.Serialization;
using Valrefen.Core.Serialization;
using System.ComponentModel;

namespace Valrefen.Core
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class EntityInstance : IEntityInstance
    {
        #region Fields

        /// <summary>
        /// These private fields are what get serialized, under the names given in DataMember,
        /// whatever the field names are.
        /// </summary>
        [DataMember(Name = "Definition")]
        private IEntityDefinition _Definition;

        [DataMember(Name = "Transform")]
        private Transform3 _Transform;

        #endregion // Fields

        #region Constructors

        public EntityInstance(IEntityDefinition definition, Transform3 transform)
        {
            this._Definition = definition;
            this._Transform = transform;
        }
        #endregion // Constructors

        #region Properties

        public IEntityDefinition Definition => _Definition;

        public Transform3 Transform => _Transform;

        #endregion // Properties
    }
}
