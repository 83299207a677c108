/*
 * Holds an immutable luminaire made of source instances plus an optional housing geometry and
 * other geometry. Every convenience constructor chains to the three-argument one, which stores the
 * sources as an immutable array. WithSources changes the sources without touching the original.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;

namespace Valrefen.Core.Photometry
{
    /// <summary>
    /// A luminaire in its own frame: its light sources, its housing and any other geometry.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class LuminaireDefinition
    {
        public LuminaireDefinition(params SourceInstance[] sources)
            : this(sources, null, null)
        {
        }

        public LuminaireDefinition(ISurfaceGeometry housingGeometry)
            : this(Enumerable.Empty<SourceInstance>(), housingGeometry, null)
        {
        }

        public LuminaireDefinition(SourceInstance source, ISurfaceGeometry housingGeometry)
            : this(new[] { source }, housingGeometry, null)
        {
        }

        public LuminaireDefinition(IEnumerable<SourceInstance> sources, ISurfaceGeometry housingGeometry)
            : this(sources, housingGeometry, null)
        {
        }

        public LuminaireDefinition(IEnumerable<SourceInstance> sources, ISurfaceGeometry? housingGeometry, ISurfaceGeometry? otherGeometry)
        {
            // ToImmutableArray copies the given sources, so later changes to the caller's
            // collection do not reach this definition.
            _Sources = sources.EmptyIfNullValrefen().ToImmutableArray();
            _HousingGeometry = housingGeometry;
            _OtherGeometry = otherGeometry;
        }

        public ImmutableArray<SourceInstance> Sources => _Sources;

        public LuminaireDefinition WithSources(ImmutableArray<SourceInstance> value)
        {
            // MemberwiseClone is shallow, so the copy shares the geometry objects with the
            // original.
            var copy = (LuminaireDefinition)MemberwiseClone();
            copy._Sources = value;
            return copy;
        }

        public ISurfaceGeometry? HousingGeometry => _HousingGeometry;

        public ISurfaceGeometry? OtherGeometry => _OtherGeometry;

        /// <summary>
        /// The data members sit on the private fields, so deserialization fills them directly
        /// without running a constructor.
        /// </summary>
        [DataMember(Name = "Sources")]
        private ImmutableArray<SourceInstance> _Sources;

        [DataMember(Name = "HousingGeometry")]
        private ISurfaceGeometry? _HousingGeometry;

        [DataMember(Name = "OtherGeometry")]
        private ISurfaceGeometry? _OtherGeometry;
    }
}
