using Valrefen.Core.Collections;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Valrefen.Core
{
    /// <summary>
    /// Provides information on a 3D mesh polygon.
    /// </summary>
    [DataContract(Namespace = "")]
    [ImmutableObject(true)]
    public class MeshPolygon
    {
        /// <summary>
        /// Indices point into a vertex list that is held elsewhere; nothing here checks that they
        /// are in range.
        /// </summary>
        [DataMember(Name = "Indices")]
        private ImmutableArray<int> _Indices;

        /// <summary>
        /// Initializes a new instance of the <see cref="MeshPolygon"/> class.
        /// </summary>
        public MeshPolygon() : this(null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MeshPolygon"/> class.
        /// </summary>
        /// <param name="indices">The indices.</param>
        public MeshPolygon(IEnumerable<int> indices)
        {
            // Null input becomes an empty array, so Indices is never default. The parameterless
            // constructor relies on this for serialization.
            _Indices = indices.EmptyIfNullValrefen().ToImmutableArray();
        }

        /// <summary>
        /// Gets the indices.
        /// </summary>
        public ImmutableArray<int> Indices
        {
            get { return _Indices; }
        }

        /// <summary>
        /// Offsets all indices by the given index offset.
        /// </summary>
        /// <param name="indexOffset">The index offset.</param>
        public MeshPolygon Offset(int indexOffset)
        {
            // Used when meshes are concatenated: adding the vertex count of the earlier meshes
            // keeps the indices pointing at the right vertices.
            return new MeshPolygon(Indices.Select(x => x + indexOffset));
        }

        /// <summary>
        /// Reverses the order of the indices.
        /// </summary>
        public MeshPolygon Reverse()
        {
            // Reversing the index order flips the winding, and with it the facing of the polygon.
            return new MeshPolygon(Indices.Reverse());
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            return _Indices.ToString();
        }
    }
}
