/*
 * Immutable, serializable set of entity instances and a material table keyed by name. Both are
 * copied into immutable collections at construction, so later changes to the caller's sequence or
 * dictionary do not affect it.
 */
using Valrefen.Core.Serialization;
using System.Collections.Immutable;
using System.Runtime.Serialization;
using System.ComponentModel;
using System.Collections.Generic;

namespace Valrefen.Core
{
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class LightingEnvironment
    {
        #region Fields
        
        [DataMember(Name = "Entities")]
        private ImmutableArray<EntityInstance> _Entities;

        [DataMember(Name = "Materials")]
        private ImmutableDictionary<string, Material> _Materials;

        #endregion

        #region Constructors

        public LightingEnvironment(IEnumerable<EntityInstance> entities, IReadOnlyDictionary<string, Material> materials)
        {
            // The inputs pass through EmptyIfNullValrefen before being copied into an immutable
            // collection.
            _Entities = entities.EmptyIfNullValrefen().ToImmutableArray();
            // ToImmutableDictionary uses the default key comparer, not the source dictionary's
            // comparer.
            _Materials = materials.EmptyIfNullValrefen().ToImmutableDictionary();
        }

        #endregion

        #region Properties

        public ImmutableArray<EntityInstance> Entities => _Entities;

        public ImmutableDictionary<string, Material> Materials => _Materials;

        #endregion
    }
}
